// The contract of the controls a PropertyControl row hosts (AddCustomControlRow): the code names it
// ICustomPropertyControl (namespace Interfaces), ISomethingHasHappened and IStandardPropertyControl
// (namespace BelreDor); the three controls of this library each implement it under one of these names.
namespace Interfaces
{
    using System;

    public interface ICustomPropertyControl
    {
        event EventHandler SomethingHasHappened;
        void GetLatestEventAttributes(out string controlname, out string eventname, out object newvalue);
        void SetValue(object value);
        void SetTooltip(string tooltip);
        void SetContainedControlsLookBasedOnEnableAndErrorProperties(bool enabled, bool isInError);
    }
}

namespace ValnoTix
{
    public interface ISomethingHasHappened : Interfaces.ICustomPropertyControl { }
}

namespace BelreDor
{
    public interface IStandardPropertyControl : Interfaces.ICustomPropertyControl { }
}
