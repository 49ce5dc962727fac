/*
 * Backs a file and controller management page, where each command is bound to a can-execute check
 * and an action that mostly delegates to IServiceInterface, using file dialogs to pick local
 * paths. Most actions need a live connection, but every guarded command is also enabled while
 * Options.IsGodModeActive is set, which two toggle commands flip after a timed click pattern.
 * Firmware loading is a chain of warning, file choice, update dialog and result message. Resetting
 * defaults needs two confirmations before the service call.
 */
namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.FileWizard
{
    using item.FenriVo.Services;
    using item.FenriVo.Translation;
    using Microsoft.Win32;
    using System;
    using System.Threading.Tasks;
    using System.Windows.Input;
    using ItemController = item.FenriVo.Models.FileWizard.FileWizard;

    public class FileWizard : FunctionalPage
    {
        private static readonly ICommand SaveToFileCommand = GetResource<ICommand>();
        private static readonly ICommand LoadFromFileCommand = GetResource<ICommand>();
        private static readonly ICommand LoadPositionsFromFileCommand = GetResource<ICommand>();
        private static readonly ICommand SaveToControllerCommand = GetResource<ICommand>();
        private static readonly ICommand LoadFromControllerCommand = GetResource<ICommand>();
        private static readonly ICommand SaveToSDCommand = GetResource<ICommand>();
        private static readonly ICommand ReadFromSDCommand = GetResource<ICommand>();
        private static readonly ICommand ResetControllerDefaultsCommand = GetResource<ICommand>();
        private static readonly ICommand ResetControllerCommand = GetResource<ICommand>();
        private static readonly ICommand SystemReportCommand = GetResource<ICommand>();
        private static readonly ICommand ToggleExpertModeCommand = GetResource<ICommand>();
        private static readonly ICommand ToggleGodMode1Command = GetResource<ICommand>();
        private static readonly ICommand ToggleGodMode2Command = GetResource<ICommand>();
        private static readonly ICommand LoadFirmwareCommand = GetResource<ICommand>();

        /// <summary>
        /// Reassigned on each use, so they hold the most recently shown dialog; the firmware dialog
        /// uses a local variable instead.
        /// </summary>
        private OpenFileDialog OpenFileDialog;
        private SaveFileDialog SaveFileDialog;

        private IServiceInterface _service;
        private MessageModel _messageModel;
        /// <summary>
        /// Shared by both god-mode toggles: the time of the last click on either and a count per
        /// toggle. LastGodClick starts at DateTime.MinValue, so the very first click always resets
        /// both counters.
        /// </summary>
        private DateTime LastGodClick;
        private int God1Counter;
        private int God2Counter;

        public new ItemController Model => (ItemController)base.Model;

        public FileWizard(IServiceInterface service, MessageModel messageModel) : base(service.GetFileWizard())
        {
            _service = service;
            _messageModel = messageModel;

            Title = new TranslatedString("Title_FileWizard");
            HelpSearchKey = "Help_FileWizard";
            HelpResource = "FileWizardHelp";

            HasHorizontalScrollBar = false;
            HasVerticalScrollBar = true;

            InitializeCommandBindings();
        }

        private void InitializeCommandBindings()
        {
            // && binds tighter than ||, so this reads (connected and valid data) or god mode; god
            // mode alone enables saving.
            CommandHandler.Register(
                SaveToFileCommand,
                () => _service.IsConnected && Model.HasValidData.Value || Options.IsGodModeActive,
                () => SaveToFile());

            CommandHandler.Register(
                LoadFromFileCommand,
                () => _service.IsConnected || Options.IsGodModeActive,
                () => OpenFromFile());

            CommandHandler.Register(
                LoadPositionsFromFileCommand,
                () => _service.IsConnected || Options.IsGodModeActive,
                () => OpenPositionsFromFile());

            CommandHandler.Register(
                SaveToControllerCommand,
                () => SaveToControllerCanExecute() || Options.IsGodModeActive,
                () => _service.SaveToController());

            // No can-execute check here; the action itself decides between loading and connecting.
            CommandHandler.Register(LoadFromControllerCommand, () => LoadFromController());

            CommandHandler.Register(
               SaveToSDCommand,
               () => _service.IsConnected || Options.IsGodModeActive,
               () => _service.SaveToSDCard());

            CommandHandler.Register(
                ReadFromSDCommand,
                () => _service.IsConnected || Options.IsGodModeActive,
                () => _service.ReadFromSDCard());

            CommandHandler.Register(
                ResetControllerDefaultsCommand,
                () => _service.IsConnected || Options.IsGodModeActive,
                () => ResetControllerDefaults());

            CommandHandler.Register(
                ResetControllerCommand,
                () => _service.IsConnected || Options.IsGodModeActive,
                () => _service.ResetController());

            // These four commands have no can-execute check, so they stay enabled without a
            // connection.
            CommandHandler.Register(SystemReportCommand, () => ShowSystemReport());

            CommandHandler.Register(ToggleExpertModeCommand, () => ToggleExpertMode());

            CommandHandler.Register(ToggleGodMode1Command, () => ToggleGodMode1());

            CommandHandler.Register(ToggleGodMode2Command, () => ToggleGodMode2());

            CommandHandler.Register(
                LoadFirmwareCommand,
                () => LoadFirmwareCanExecute() || Options.IsGodModeActive,
                () => LoadFirmware());
        }

        private void LoadFromController()
        {
            // When disconnected, a call only starts a TCP/IP connection; loading takes another
            // invocation once connected.
            if (_service.IsConnected)
            {
                _service.LoadFromController();
            }
            else
            {
                _service.Connect(item.ControllerCore.ComDeviceType.TCP_IP, true);
            }
        }

        private void OpenFromFile()
        {
            OpenFileDialog = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".ims",
                Filter = "ims/imd Datei (*.ims;*.imd)|*.ims;*.imd|Alle Dateien (*.*)|*.*",
                FilterIndex = 1
            };

            // ShowDialog returns bool?, so both false and null count as cancel and nothing is
            // opened.
            if (OpenFileDialog.ShowDialog() == true)
            {
                _service.OpenFromFile(OpenFileDialog.FileName);
                _service.WorkOffline();
            }
        }

        /// <summary>
        /// Returns true only after the service save has completed, and false when the dialog is
        /// cancelled; the command binding discards this result.
        /// </summary>
        public async Task<bool> SaveToFile()
        {
            SaveFileDialog = new SaveFileDialog
            {
                FileName = "",
                DefaultExt = ".ims",
                Filter = "ims Datei (*.ims)|*.ims|Alle Dateien (*.*)|*.*",
                FilterIndex = 1
            };

            if (SaveFileDialog.ShowDialog() == true)
            {
                await _service.SaveToFile(SaveFileDialog.FileName);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Same flow as OpenFromFile, but with a filter offering only .ims files besides all files,
        /// and with two extra false arguments to the service.
        /// </summary>
        private void OpenPositionsFromFile()
        {
            OpenFileDialog = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".ims",
                Filter = "ims Datei v2.0 only (*.ims)|*.ims|Alle Dateien (*.*)|*.*",
                FilterIndex = 1
            };

            if (OpenFileDialog.ShowDialog() == true)
            {
                _service.OpenFromFile(OpenFileDialog.FileName, false, false);
                _service.WorkOffline();
            }
        }

        private bool SaveToControllerCanExecute()
        {
            return (_service.IsConnected && Model.HasValidData.Value);
        }

        private void ShowSystemReport()
        {
            Application.Create<DialogModels.SystemReport>().RunOnce();
        }

        private void ToggleExpertMode()
        {
            Options.IsExpertModeActive = !Options.IsExpertModeActive;
        }

        /// <summary>
        /// Either toggle first resets both counters if more than 3 seconds have passed since the
        /// last click on either. The mode flips on the click that makes the counts exactly 6 and 9,
        /// in any interleaving, for example six clicks on the first and nine on the second, each
        /// within 3 seconds of the previous. One more click on either moves past the match, so the
        /// mode does not flip again until a reset.
        /// </summary>
        private void ToggleGodMode1()
        {
            if ((DateTime.UtcNow - LastGodClick).TotalSeconds > 3)
            {
                God1Counter = 0;
                God2Counter = 0;
            }

            God1Counter++;
            LastGodClick = DateTime.UtcNow;
            if (God1Counter == 6 && God2Counter == 9) Options.IsGodModeActive = !Options.IsGodModeActive;
        }

        private void ToggleGodMode2()
        {
            if ((DateTime.UtcNow - LastGodClick).TotalSeconds > 3)
            {
                God1Counter = 0;
                God2Counter = 0;
            }

            God2Counter++;
            LastGodClick = DateTime.UtcNow;
            if (God1Counter == 6 && God2Counter == 9) Options.IsGodModeActive = !Options.IsGodModeActive;
        }

        private void LoadFirmware()
        {
            var warningResult = ShowFirmwareWarning();
            // Any result other than Accept from the warning, including its Cancel-labelled retry
            // button, stops before a file is chosen.
            if (warningResult != MessageResult.Accept) return;

            var firmwareFileDialog = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".mot",
                Filter = "mot Datei (*.mot)|*.mot|Alle Dateien (*.*)|*.*",
                FilterIndex = 1
            };

            if (firmwareFileDialog.ShowDialog() == true)
            {
                var fwUpdateDialog = Application.Create<DialogModels.FirmwareUpdate>();
                fwUpdateDialog.FileName = firmwareFileDialog.FileName;
                int result = fwUpdateDialog.RunOnce();

                // A result of 0 is treated as success; otherwise the dialog's cancel flag is
                // checked before the code is treated as an error.
                if (result == 0)
                {
                    new ErrorMessage("Title_LoadFirmware", "Info_FirmwareUpdated").RunOnce();
                }
                else if (fwUpdateDialog.IsCancelled)
                {
                    new ErrorMessage("Title_LoadFirmware", "Error_FirmwareUpdateAborted").RunOnce();
                }
                else
                {
                    // The message is the generic error text, a blank line, then the code-specific
                    // text.
                    string msg = new TranslatedString("Error_FirmwareUpdateError").Text;
                    msg = msg + Environment.NewLine + Environment.NewLine;
                    msg = msg + GetFirmwareErrorMessage(result).Text;
                    ErrorMessage.ShowRaw("Title_LoadFirmware", msg);
                }
            }
        }

        private bool LoadFirmwareCanExecute()
        {
            // Requires a connection and index 12 of the status word to be clear.
            return ((_service.IsConnected && !Model.StatusWord.Values[12] /*no HQC function*/));
        }

        private MessageResult ShowFirmwareWarning()
        {
            // The retry button is shown with the Button_Cancel text as its label.
            ErrorMessage message = new ErrorMessage("Title_LoadFirmware", "Warning_FirmwareBackupParameters")
            {
                HasRetryButton = true,
                RetryKey = "Button_Cancel"
            };
            
            return message.RunOnce();
        }

        private TranslatedString GetFirmwareErrorMessage(int code)
        {   
            // Builds the key from the code, so 7 gives "Error_Firmware7" and -3 gives
            // "Error_Firmware-3". Text equal to the key wrapped in exclamation marks is taken as a
            // missing translation and replaced by Error_UnknownError.
            string key = "Error_Firmware" + code.ToString();
            TranslatedString message = new TranslatedString(key);
            if (message.Text == "!" + key + "!")
            {
                message = new TranslatedString("Error_UnknownError");
            }

            return message;
        }

        private async Task ResetControllerDefaults()
        {
            // Two confirmations in turn: OK on this dialog, then a true result from the clearance
            // warning. Either refusal returns before the service call.
            if (Message.Show("Confirm_ResetControllerDefaults", "Title_Information", MessageButton.OKCancel) != MessageResult.Accept)
            {
                return;
            }

            var clearanceResult = await _messageModel.ShowClearanceWarningMessage();
            if (!clearanceResult) return;
            
            await _service.ResetControllerDefaults();
        }
    }
}
