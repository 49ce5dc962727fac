/*
 * Defines the argument objects that carry a ControllerAction or an Exception, the list of
 * controller actions, and a dispatcher interface whose two methods each accept a delegate.
 */
using System;

namespace item.FenriVo.Interop
{
    public class ActionEventArgs
    {
        public ControllerAction Action { get; private set; }
        public ActionEventArgs(ControllerAction action)
        {
            Action = action;
        }
    }

    public class ErrorEventArgs
    {
        public Exception Error { get; private set; }
        public ErrorEventArgs(Exception error)
        {
            Error = error;
        }
    }

    public enum ControllerAction
    {
        None = 0,
        /// <summary>
        /// Numbering starts explicitly at Save = 1, so later members count upward from it: SaveFile
        /// is 2 and SaveSDFailed is 10.
        /// </summary>
        Save = 1,
        SaveFile,
        SaveAndReset,
        Reset,
        ResetDefaults,
        LoadFile,
        LoadSD,
        SaveSD,
        LoadSDFailed,
        SaveSDFailed
    }
}

namespace item.FenriVo.Services
{
    public interface IGuiDispatcher
    {
        void BeginInvoke(Action action);
        void Invoke(Action action);
    }
}
