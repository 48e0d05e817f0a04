using System;
using System.Runtime.InteropServices;

namespace TestComplete.VSI.Tests
{
    /// <summary>
    /// The service of the test type: the package provides it, the TUIP implements it.
    /// </summary>
    [Guid(TestCompleteConsts.STestCompleteServiceID)]
    public interface STestCompleteTestService
    {
    }
}
