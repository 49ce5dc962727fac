// Stands in for item.ControllerCore.ErrorDump: the controller's error and warning buffer as read out.
using System.Collections.Generic;

namespace item.ControllerCore
{
    public class ErrorDump
    {
        public List<ErrorDescription> Errors { get; } = new List<ErrorDescription>();

        public List<WarningDescription> Warnings { get; } = new List<WarningDescription>();
    }
}
