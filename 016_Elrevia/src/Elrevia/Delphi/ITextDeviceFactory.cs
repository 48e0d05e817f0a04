/*
 * Contract that opens and closes a Text device, each call returning an int.
 */
using RTL = Elrevia.Delphi.RTL;

namespace Elrevia.Delphi
{
    public interface ITextDeviceFactory
    {
        int Open(Text t, ushort Mode);

        int Close(Text t);
    }
}
