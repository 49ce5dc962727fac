using System.Threading.Tasks;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Wpf.ViewModels.DialogModels;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The tool's shared message boxes (clearance warnings, controller locked), one per kernel.
    /// </summary>
    public class MessageModel : WpfModel
    {
        /// <summary>
        /// Lists the set lock bits of the controller.
        /// </summary>
        public void ShowControllerLockedMessage(UIntData lockStatus)
        {
            new ControllerLockedDialog(lockStatus).RunOnce();
        }

        /// <summary>
        /// Tells that the drive may not be enabled (missing product data or enable inputs).
        /// </summary>
        public void ShowClearanceErrorMessage()
        {
            new ErrorMessage("Title_Caution", "Error_ControllerClearance") { Icon = MessageIcon.Error }.RunOnce();
        }

        /// <summary>
        /// Warns that the axis may move; true when the user goes on.
        /// </summary>
        public Task<bool> ShowClearanceWarningMessage()
        {
            return Task.FromResult(Application.ShowMovementWarning() == MessageResult.Accept);
        }
    }
}
