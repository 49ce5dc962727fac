using System.Windows.Input;
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.Properties;
using Microsoft.Win32;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew;

/// <summary>
/// Model object which is used to represent the welcome page of the initial operation wizard.
/// </summary>
public class WelcomePage : WizardPage
{
    /// <summary>
    /// Both reset paths go through this message model, so the clearance warning is always shown
    /// before the controller is touched.
    /// </summary>
    private IServiceInterface _service;
    private MessageModel _messageModel;

    /// <summary>
    /// Gets the file name of the opened imd project file (if there was one).
    /// </summary>
    public string? ImdFileName {
        get; 
        private set; 
    }

    /// <summary>
    /// Gets the command which is executed when the user clicked the "no reset" button.
    /// </summary>
    public ICommand NoResetCommand {
        get;
    } = new RoutedCommand();

    /// <summary>
    /// Gets the command which is executed when the user clicked the "reset only" button.
    /// </summary>
    public ICommand ResetOnlyCommand {
        get; 
    } = new RoutedCommand();

    /// <summary>
    /// Gets the command which is executed when the user clicked the "reset and file" button.
    /// </summary>
    public ICommand ResetAndFileCommand {
        get; 
    } = new RoutedCommand();

    /// <summary>
    /// Initializes a new instance of the <see cref="WelcomePage"/> class.
    /// </summary>
    /// <param name="service">The service implementation.</param>
    /// <param name="messageModel">The message model used to show warnings.</param>
    public WelcomePage(IServiceInterface service, MessageModel messageModel)
        : base(null)
    {
        // The base page gets no model; this page's result is ImdFileName plus the validated state.
        this._service = service;
        this._messageModel = messageModel;
        Title = new TranslatedString("Title_Start");
        HelpSearchKey = "Help_Initialization";
        HelpResource = "InitialOperationConnectionHelp";
        InitializeCommandBindings();
    }

    /// <summary>
    /// Intializes the command handlings of this page.
    /// </summary>
    private void InitializeCommandBindings()
    {
        // Each button maps to exactly one outcome. Every path that finishes sets ImdFileName
        // first, so later pages can tell whether a project file was loaded.
        CommandHandler.Register(NoResetCommand, () => ContinueWithoutReset());
        CommandHandler.Register(ResetOnlyCommand, () => ResetController());
        CommandHandler.Register(ResetAndFileCommand, () => OpenMotionDesignerFile());
    }

    /// <summary>
    /// Continues the wizard without resetting the controller.
    /// </summary>
    private void ContinueWithoutReset()
    {
        // Cleared so that a project chosen in an earlier run of the wizard is not carried forward.
        ImdFileName = null;
        IsValidated = true;
        OnFinished();
    }

    /// <summary>
    /// Resets the controller to its default configuration.
    /// </summary>
    private async void ResetController()
    {
        // Declining returns before any reset, and the page stays unvalidated and unfinished.
        var clearanceResult = await _messageModel.ShowClearanceWarningMessage();
        if (!clearanceResult)
        {
            return;
        }

        // If the reset throws, the remaining lines never run, so the page is neither validated nor
        // finished.
        await _service.ResetControllerDefaults();
        ImdFileName = null;
        IsValidated = true;
        OnFinished();
    }

    /// <summary>
    /// Resets the controller and opens an imd project file.
    /// </summary>
    private async void OpenMotionDesignerFile()
    {
        var clearanceResult = await _messageModel.ShowClearanceWarningMessage();
        if (!clearanceResult)
        {
            return;
        }

        // Clearance is asked before the file dialog. Agreeing and then cancelling the dialog
        // leaves the controller unreset and the page unfinished.
        var fileDialog = new OpenFileDialog
        {
            Filter = "item MotionDesigner®-Datei (*.imd)|*.imd",
            FileName = ""
        };

        if (fileDialog.ShowDialog() == true)
        {
            await _service.ResetAndOpenImdFile(fileDialog.FileName);
            // Stored only after the reset and load have returned, so a failing call leaves the
            // previous value in place.
            ImdFileName = fileDialog.FileName;
            IsValidated = true;
            OnFinished();
        }
    }

    /// <inheritdoc/>
    public override void Reset()
    {
        base.Reset();
        // Cleared here as well so that a restarted wizard begins with no project file.
        ImdFileName = null;
    }
}
