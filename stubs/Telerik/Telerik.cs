// Stand-in for the Telerik WinForms controls (a vendor suite that can't be had here): controls and
// argument/handler types under the vendor's full names, with only the events, properties and
// argument types that the recording providers of 015 hook and read. Each control raises its event
// when its state really changes.
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.Enumerations;

namespace Telerik.WinControls.Enumerations
{
    public enum ToggleState { Off, On, Indeterminate }
}

namespace Telerik.WinControls
{
    public class TextChangingEventArgs : CancelEventArgs
    {
        public TextChangingEventArgs(string oldValue, string newValue) { OldValue = oldValue; NewValue = newValue; }
        public string OldValue { get; }
        public string NewValue { get; }
    }

    public delegate void TextChangingEventHandler(object sender, TextChangingEventArgs e);
}

namespace Telerik.WinControls.UI
{
    public class StateChangedEventArgs : EventArgs
    {
        public StateChangedEventArgs(ToggleState toggleState) { ToggleState = toggleState; }
        public ToggleState ToggleState { get; }
    }

    public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs args);

    public enum RadPopupCloseReason { CloseCalled, Keyboard, Mouse }

    public class RadPopupClosedEventArgs : EventArgs
    {
        public RadPopupClosedEventArgs(RadPopupCloseReason closeReason) { CloseReason = closeReason; }
        public RadPopupCloseReason CloseReason { get; }
    }

    public delegate void RadPopupClosedEventHandler(object sender, RadPopupClosedEventArgs args);

    public class RadToggleButton : Control
    {
        ToggleState toggleState;
        public event StateChangedEventHandler ToggleStateChanged;

        public ToggleState ToggleState
        {
            get => toggleState;
            set { if (toggleState != value) { toggleState = value; ToggleStateChanged?.Invoke(this, new StateChangedEventArgs(value)); } }
        }
    }

    public class RadCheckBox : RadToggleButton
    {
    }

    /// <summary>A text box whose text changes only after TextChanging lets it.</summary>
    public class RadTextBox : Control
    {
        public event Telerik.WinControls.TextChangingEventHandler TextChanging;

        public override string Text
        {
            get => base.Text;
            set
            {
                if (value == base.Text) return;
                var e = new Telerik.WinControls.TextChangingEventArgs(base.Text, value);
                TextChanging?.Invoke(this, e);
                if (!e.Cancel) base.Text = value;
            }
        }
    }

    public class RadMaskedEditBox : RadTextBox
    {
    }

    public class RadComboBox : Control
    {
        public bool IsPopupOpen { get; private set; }
        public event EventHandler DropDownOpened;
        public event RadPopupClosedEventHandler DropDownClosed;

        public void ShowDropDown()
        {
            if (IsPopupOpen) return;
            IsPopupOpen = true;
            DropDownOpened?.Invoke(this, EventArgs.Empty);
        }

        public void CloseDropDown()
        {
            if (!IsPopupOpen) return;
            IsPopupOpen = false;
            DropDownClosed?.Invoke(this, new RadPopupClosedEventArgs(RadPopupCloseReason.CloseCalled));
        }
    }

    public class RadMultiColumnComboBox : RadComboBox
    {
    }

    public class RadCalendar : Control, INotifyPropertyChanged
    {
        DateTime focusedDate;
        public event PropertyChangedEventHandler PropertyChanged;

        public DateTime FocusedDate
        {
            get => focusedDate;
            set { if (focusedDate != value) { focusedDate = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs("FocusedDate")); } }
        }
    }

    /// <summary>Value of a scroll bar, track bar, spin editor or date-time picker.</summary>
    public class ValueControl<T> : Control
    {
        T value;
        public event EventHandler ValueChanged;

        public T Value
        {
            get => value;
            set { if (!Equals(this.value, value)) { this.value = value; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        }
    }

    /// <summary>
    /// These four controls share this one base class here, while in Telerik each has its own base
    /// chain under RadControl, so a type test against ValueControl&lt;T&gt; would not match them
    /// there.
    /// </summary>
    public class RadDateTimePicker : ValueControl<DateTime> { }
    public class RadScrollBar : ValueControl<int> { }
    public class RadSpinEditor : ValueControl<decimal> { }
    public class RadTrackBar : ValueControl<int> { }
}
