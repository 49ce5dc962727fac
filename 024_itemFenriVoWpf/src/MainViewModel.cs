/*
 * Serves as the main window's view model. It builds the dashboard, wizards, parameter, positioning
 * and sidebar areas, wires the shared command resources to handlers, and tracks which area and
 * page are shown. Service events and status-model property changes flow into this class and drive
 * the loading state, the calibration lock, the fallback to the dashboard on disconnect, and a
 * staged shutdown. All selection side effects run through the overridden OnPropertyChanged.
 * Closing the main window is cancelled until TryShutdownApplication has handled controller locking
 * and saving and then sets _isApplicationClosing.
 */
using item.ControllerCore;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels;
using item.FenriVo.Wpf.ViewModels.DialogModels;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Dashboard;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Downloads;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.FileWizard;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Interop;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning;
using item.FenriVo.Wpf.ViewModels.SidebarItems;
using item.FenriVo.Wpf.ViewModels.StatusItems;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Documents;
using System.Windows.Input;
using Ninject;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;
using TriniDat.AFW.Wpf.Windows;
using item.FenriVo.Models;
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Wpf
{
	public class MainViewModel : ViewModel<object>
	{
		private IServiceInterface _service;
		private LanguageModel _selectedLanguage;
		private bool _isParameterAreaActive;
		private bool _isPositioningAreaActive;
		private FunctionalArea _selectedSidebarItem;
		private FunctionalArea _selectedArea;
		private FunctionalArea _selectedParameterArea;
		private FunctionalArea _selectedPositioningArea;
		private FunctionalPage _selectedPage;
		private bool _isGuiDisabled;
		private bool _isLoading;
		private TranslatedString _loadingMessage;
		private bool _isCalibrating;
		/// <summary>
		/// The command instances are fetched once from shared resources by key.
		/// InitializeCommandBindings attaches behaviour to each one through CommandHandler, so
		/// views bound to the same resource key reach these handlers.
		/// </summary>
		private static readonly ICommand ShowDashboardPageCommand = GetResource<ICommand>("ShowDashboardPageCommand");
		private static readonly ICommand ShowInitializationWizardCommand = GetResource<ICommand>("ShowInitializationWizardCommand");
		private static readonly ICommand RestartInitiationCommand = GetResource<ICommand>("RestartInitiationCommand");
		private static readonly ICommand ShowParametersPageCommand = GetResource<ICommand>("ShowParametersPageCommand");
		private static readonly ICommand ShowPositioningPageCommand = GetResource<ICommand>("ShowPositioningPageCommand");
		private static readonly ICommand ShowCourseProgramCommand = GetResource<ICommand>("ShowCourseProgramCommand");
		private static readonly ICommand ShowFileWizardCommand = GetResource<ICommand>("ShowFileWizardCommand");
		private static readonly ICommand ShowDownloadsCommand = GetResource<ICommand>("ShowDownloadsCommand");
		private static readonly ICommand ShowCANOpenPageCommand = GetResource<ICommand>("ShowCANOpenPageCommand");
		private static readonly ICommand ShowPROFIBUSPageCommand = GetResource<ICommand>("ShowPROFIBUSPageCommand");
		private static readonly ICommand UnlockExpertPageCommand = GetResource<ICommand>("UnlockExpertPageCommand");
		private static readonly ICommand CloseApplicationCommand = GetResource<ICommand>("CloseApplicationCommand");
		private static readonly ICommand MinimizeApplicationCommand = GetResource<ICommand>("MinimizeApplicationCommand");
		private static readonly ICommand MaximizeApplicationCommand = GetResource<ICommand>("MaximizeApplicationCommand");
		private static readonly ICommand UndockSidebarItemCommand = GetResource<ICommand>("UndockSidebarItemCommand");
		private static readonly ICommand DragSidebarItemCommand = GetResource<ICommand>("DragSidebarItemCommand");
		private static readonly ICommand ShowOscilloscopeCommand = GetResource<ICommand>("ShowOscilloscopeCommand");
		private static readonly ICommand ToggleClearanceCommand = GetResource<ICommand>("ToggleClearanceCommand");
		private static readonly ICommand ClearAllErrorsCommand = GetResource<ICommand>("ClearAllErrorsCommand");
		private static readonly ICommand DumpErrorsCommand = GetResource<ICommand>("DumpErrorsCommand");
		private static readonly ICommand ShowErrorsCommand = GetResource<ICommand>("ShowErrorsCommand");
		private static readonly ICommand DisconnectRegulatorCommand = GetResource<ICommand>("DisconnectRegulatorCommand");
		private static readonly ICommand ConnectRegulatorCommandUSB = GetResource<ICommand>("ConnectRegulatorCommandUSB");
		private static readonly ICommand ConnectRegulatorCommandCOM = GetResource<ICommand>("ConnectRegulatorCommandCOM");
		private static readonly ICommand ConnectRegulatorCommandUDP = GetResource<ICommand>("ConnectRegulatorCommandUDP");
		private static readonly ICommand ConnectRegulatorCommandAUTO = GetResource<ICommand>("ConnectRegulatorCommandAUTO");
		private static readonly ICommand ConnectRegulatorCommandLAB = GetResource<ICommand>("ConnectRegulatorCommandLAB");
		private static readonly ICommand ApplySettingsCommand = GetResource<ICommand>("ApplySettingsCommand");
		private static readonly ICommand OpenOfflineHelpCommand = GetResource<ICommand>("OpenOfflineHelpCommand");
		private static readonly ICommand OpenOnlineHelpCommand = GetResource<ICommand>("OpenOnlineHelpCommand");
		private static readonly ICommand HideHelpCommand = GetResource<ICommand>("HideHelpCommand");
		private static readonly ICommand OpenDriveConfigurationCommand = GetResource<ICommand>("OpenDriveConfigurationCommand");
		/// <summary>
		/// Set only by CloseApplication(true). While it is false, MainWindowClosing cancels every
		/// close request and routes it through TryShutdownApplication.
		/// </summary>
		private bool _isApplicationClosing;
		/// <summary>
		/// Set when the user picks the lock option at shutdown. StatusWordChanged then closes the
		/// window once status bit 12 clears, and CloseApplication(false) resets the flag.
		/// </summary>
		private bool _isLockingRegulator;

		public string ApplicationBuild { get; private set; }

		public string ApplicationVersion { get; private set; }

		public string TestVersion { get; private set; }

		public DashboardWizard Dashboard { get; private set; }

		public InitializationWizard InitializationWizard { get; private set; }

		public CourseProgram CourseProgram { get; private set; }

		public List<FunctionalArea> ParameterAreas { get; private set; }

		public List<FunctionalArea> PositioningAreas { get; private set; }

		public FileWizard FileWizardPage { get; private set; }

		public Downloads DownloadsPage { get; private set; }

		public List<FunctionalArea> SidebarItems { get; private set; }

		public ObservableCollection<FunctionalArea> DockedSidebarItems { get; private set; }

		public IEnumerable<LanguageModel> Languages { get; private set; }

		/// <summary>
		/// The setter applies the culture, help resources and service language through
		/// SetSelectedLanguage before raising the change.
		/// </summary>
		public LanguageModel SelectedLanguage
		{
			get
			{
				return _selectedLanguage;
			}
			set
			{
				SetSelectedLanguage(value);
				OnPropertyChanged(() => SelectedLanguage);
			}
		}

		public string LABAddress
		{
			get { return "itemLab Axis 1"; }
			set
			{
				OnPropertyChanged(() => LABAddress);
			}
		}

		public ErrorStatusModel ErrorModel { get; private set; }

		public OperationStatus ModeModel { get; private set; }

		public HelpViewModel HelpModel { get; private set; }

		public ContextualHelp ContextualHelp { get; private set; }

		/// <summary>
		/// Casts the model handed to the base constructor, which is the service's status model, so
		/// every status value read in this class comes from that object.
		/// </summary>
		public new StatusModel Model
		{
			get
			{
				return (StatusModel)base.Model;
			}
		}

		[Inject]
		public Options Options { get; set; }

		/// <summary>
		/// A computed value. InitiationWizard_PropertyChanged raises its change notification
		/// whenever the wizard's IsActive or IsFinished changes.
		/// </summary>
		public bool IsInitiationWizardActiveAndNotFinished
		{
			get
			{
				return this.InitializationWizard.IsActive && !this.InitializationWizard.IsFinished;
			}
		}

		public bool IsParameterAreaActive
		{
			get
			{
				return _isParameterAreaActive;
			}
			set
			{
				_isParameterAreaActive = value;
				OnPropertyChanged(() => IsParameterAreaActive);
			}
		}

		public bool IsPositioningAreaActive
		{
			get
			{
				return _isPositioningAreaActive;
			}
			set
			{
				_isPositioningAreaActive = value;
				OnPropertyChanged(() => IsPositioningAreaActive);
			}
		}

		public FunctionalArea SelectedSidebarItem
		{
			get
			{
				return _selectedSidebarItem;
			}
			set
			{
				_selectedSidebarItem = value;
				OnPropertyChanged(() => SelectedSidebarItem);
			}
		}

		public FunctionalArea SelectedArea
		{
			get
			{
				return _selectedArea;
			}
			set
			{
				SetSelectedArea(value);
				OnPropertyChanged(() => SelectedArea);
			}
		}

		public FunctionalArea SelectedParameterArea
		{
			get
			{
				return _selectedParameterArea;
			}
			set
			{
				_selectedParameterArea = value;
				OnPropertyChanged(() => SelectedParameterArea);
			}
		}

		public FunctionalArea SelectedPositioningArea
		{
			get
			{
				return _selectedPositioningArea;
			}
			set
			{
				_selectedPositioningArea = value;
				OnPropertyChanged(() => SelectedPositioningArea);
			}
		}

		public FunctionalPage SelectedPage
		{
			get
			{
				return _selectedPage;
			}
			set
			{
				_selectedPage = value;
				OnPropertyChanged(() => SelectedPage);
			}
		}

		public bool IsGuiDisabled
		{
			get
			{
				return _isGuiDisabled;
			}
			private set
			{
				_isGuiDisabled = value;
				OnPropertyChanged(() => IsGuiDisabled);
			}
		}

		public bool IsLoading
		{
			get
			{
				return _isLoading;
			}
			private set
			{
				_isLoading = value;
				OnPropertyChanged(() => IsLoading);
			}
		}

		public TranslatedString LoadingMessage
		{
			get
			{
				return _loadingMessage;
			}
			private set
			{
				_loadingMessage = value;
				OnPropertyChanged(() => LoadingMessage);
			}
		}

		public bool IsCalibrating
		{
			get
			{
				return _isCalibrating;
			}
			private set
			{
				_isCalibrating = value;
				OnPropertyChanged(() => IsCalibrating);
			}
		}

		public MessageModel MessageModel { get; private set; }

		/// <summary>
		/// The command bindings are registered before any area exists. Most of the lambdas reach
		/// areas only through fields that are read when the command runs.
		/// </summary>
		public MainViewModel(IServiceInterface service)
			: base(service.GetStatusModel())
		{
			_service = service;

			InitializeCommandBindings();

			ApplicationVersion = Application.VersionString;
			ApplicationBuild = Application.BuildString;
			TestVersion = "";

			// Create areas

			Dashboard = Application.Create<DashboardWizard>();

			InitializationWizard = Application.Create<InitializationWizard>();
			// This subscription lets bindings to IsInitiationWizardActiveAndNotFinished update,
			// since that property has no backing field.
			InitializationWizard.PropertyChanged += InitiationWizard_PropertyChanged;

			ParameterAreas = new List<FunctionalArea>
			{
				Application.Create<ViewModels.FunctionalAreas.BasicConfiguration>(),
				ParameterGroups.SafetyParameters,
				ParameterGroups.DeviceParameters,
				ParameterGroups.InOutParameters,
				ParameterGroups.CommunicationParameters,
			};

			CourseProgram = Application.Create<CourseProgram>();
			CourseProgram .PropertyChanged += CourseProgramPropertyChanged;

			PositioningAreas = new List<FunctionalArea>
			{
				Application.Create<ReferenceDrive>(),
				Application.Create<TestDrive>(),
			};

			FileWizardPage = Application.Create<FileWizard>();
			DownloadsPage = Application.Create<Downloads>();

			SidebarItems = new List<FunctionalArea>
			{
				Application.Create<ActualValues>(),
				Application.Create<IOMonitor>(),
				Application.Create<AnalogMonitor>(),
				Application.Create<Oscilloscope>(),
			};

			// The docked list starts as a copy of all sidebar items. Undocking removes an item
			// from it, and OnChildWindowClosed puts the item back in its original order.
			DockedSidebarItems = new ObservableCollection<FunctionalArea>(SidebarItems);

			// Create languages

			Languages = new List<LanguageModel>
			{
				new LanguageModel("de", "flagGerman"),
				new LanguageModel("en", "flagEnglish"),
				new LanguageModel("fr", "flagFrench"),
				new LanguageModel("es", "flagSpanish"),
				new LanguageModel("it", "flagItalian"),
				new LanguageModel("pl", "flagPolish"),
			};

			// SelectedPage is still null at this point, so SetSelectedLanguage skips
			// SetContextualHelp. That matters because ContextualHelp is only created below.
			InitializeSelectedLanguage();

			// Services

			MessageModel = Application.Create<MessageModel>();

			ContextualHelp = Application.Create<ContextualHelp>();

			ErrorModel = new ErrorStatusModel(Model, service);

			ModeModel = new OperationStatus(Model);

			HelpModel = new HelpViewModel();

			// Event handlings

			_service.LoadingStarted += OnLoadingStarted;
			// LoadingStarted and LoadingEnded drive IsLoading and LoadingMessage. DataLoaded and
			// Disconnected run the controller checks and the fallback navigation.
			_service.LoadingEnded += OnLoadingEnded;
			_service.DataLoaded += OnDataLoaded;
			_service.Disconnected += OnDisconnected;
			Model.StatusWord.PropertyChanged += StatusWordChanged;
			Model.MovementStatus.PropertyChanged += OnMovementStatusChanged;
			WindowManager.WindowClosed += OnChildWindowClosed;
			// Every close request, including the one sent by the close command, passes through
			// MainWindowClosing.
			WindowManager.MainWindow.Closing += MainWindowClosing;

			// Select initial views

			this.SelectedPositioningArea = this.PositioningAreas.First();
			// Each of these assignments runs OnPropertyChanged side effects. Setting the
			// positioning and parameter areas calls ShowLeftSidebarItem, which can select those
			// areas along the way. The final SelectedArea assignment makes the Dashboard the area
			// actually shown at startup.
			this.SelectedParameterArea = ParameterGroups.InOutParameters;
			this.SelectedSidebarItem = this.SidebarItems.First();
			this.SelectedArea = this.Dashboard;
		}

		private void InitiationWizard_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "IsActive" || e.PropertyName == "IsFinished")
			{
				OnPropertyChanged(() => IsInitiationWizardActiveAndNotFinished);
			}
		}

		private void CourseProgramPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Only changes to HelpResource reload the help document. Other CourseProgram changes
			// are ignored here.
			if (e.PropertyEquals(() => ((CourseProgram)sender).HelpResource))
			{
				SetContextualHelp();
			}
		}

		#region Command Initialization

		private void InitializeCommandBindings()
		{
			CommandHandler.Register(
				command: ShowDashboardPageCommand,
				execute: () => { this.ShowArea(this.Dashboard); });

			CommandHandler.Register(
				command: ShowInitializationWizardCommand,
				execute: () => { ShowArea(InitializationWizard); });

			CommandHandler.Register(
				command: RestartInitiationCommand,
				execute: () => { ResetInitiationWizard(); });

			// The parameter, positioning and course program commands are enabled only when the
			// model holds valid data or god mode is on. OnLoadingEnded and OnDisconnected call
			// InvalidateRequerySuggested so this check is run again.
			CommandHandler.Register<FunctionalArea>(
				command: ShowParametersPageCommand,
				canExecute: x => { return Model.HasValidData.Value || this.Options.IsGodModeActive; },
				execute: ShowArea);

			CommandHandler.Register<FunctionalArea>(
				command: ShowPositioningPageCommand,
				canExecute: x => { return Model.HasValidData.Value || this.Options.IsGodModeActive; },
				execute: ShowArea);

			CommandHandler.Register<FunctionalArea>(
				command: UnlockExpertPageCommand,
				execute: UnlockArea);

			CommandHandler.Register(
				command: ShowCourseProgramCommand,
				canExecute: () => { return Model.HasValidData.Value || this.Options.IsGodModeActive; },
				execute: () => { ShowArea(CourseProgram); });

			CommandHandler.Register(
				command: ShowFileWizardCommand,
				execute: () => { ShowArea(FileWizardPage); });

			CommandHandler.Register(
				command: ShowDownloadsCommand,
				execute: () => { ShowArea(DownloadsPage); });

			CommandHandler.Register(
				command: ShowCANOpenPageCommand,
				execute: () => { this.ShowArea<CANOpen>(); });

			CommandHandler.Register(
				command: ShowPROFIBUSPageCommand,
				execute: () => { this.ShowArea<Profibus>(); });

			CommandHandler.Register(
				command: CloseApplicationCommand,
				execute: () => { this.CloseApplication(false); });

			CommandHandler.Register(
				command: MinimizeApplicationCommand,
				execute: () => { this.MinimizeApplication(); });

			CommandHandler.Register(
				command: MaximizeApplicationCommand,
				execute: () => { this.MaximizeApplication(); });

			// Undock and drag share one handler. The canExecute check allows only items that are
			// still docked, so an item already shown in its own window cannot be undocked a second
			// time.
			CommandHandler.Register<FunctionalArea>(
				command: UndockSidebarItemCommand,
				canExecute: UndockSidebarWindowCanExecute,
				execute: UndockSidebarWindow);

			CommandHandler.Register<FunctionalArea>(
				command: DragSidebarItemCommand,
				canExecute: UndockSidebarWindowCanExecute,
				execute: UndockSidebarWindow);

			CommandHandler.Register(
				command: ShowOscilloscopeCommand,
				execute: ShowOscilloscope);

			CommandHandler.Register(
				command: ClearAllErrorsCommand,
				execute: ClearAllErrors);

			CommandHandler.Register(
				command: DumpErrorsCommand,
				execute: DumpErrors);

			CommandHandler.Register(
				command: ShowErrorsCommand,
				execute: ShowErrors);

			CommandHandler.Register(
				command: ToggleClearanceCommand,
				canExecute: () => { return CanToggleAmplifierClearance() || this.Options.IsGodModeActive; },
				execute: ToggleAmplifierClearance);

			// Saving and resetting the controller requires ConnectionStatus to equal 1, unless god
			// mode is on.
			CommandHandler.Register(
				command: ApplySettingsCommand,
				canExecute: () => { return ((NumericalData<int>)Model.ConnectionStatus).Value == 1 || this.Options.IsGodModeActive; },
				execute: () => { _service.SaveAndResetController(); });

			CommandHandler.Register(
				command: ConnectRegulatorCommandUSB,
				execute: ConnectToRegulatorUSB);

			CommandHandler.Register(
				command: ConnectRegulatorCommandCOM,
				execute: ConnectToRegulatorCOM);

			CommandHandler.Register(
				command: ConnectRegulatorCommandUDP,
				execute: ConnectToRegulatorUDP);

			CommandHandler.Register(
				command: ConnectRegulatorCommandAUTO,
				execute: ConnectToRegulatorAUTO);

			CommandHandler.Register(
				command: ConnectRegulatorCommandLAB,
				execute: ConnectToRegulatorLAB);

			CommandHandler.Register(
				command: DisconnectRegulatorCommand,
				execute: DisconnectFromRegulator);

			CommandHandler.Register(
				command: OpenOfflineHelpCommand,
				execute: () => { OpenOfflineHelp(); });

			CommandHandler.Register(
				command: OpenOnlineHelpCommand,
				execute: () => { OpenHelp(); });

			CommandHandler.Register(
				command: HideHelpCommand,
				execute: () => { HelpModel.IsVisible = false; });

			CommandHandler.Register(
				command: OpenDriveConfigurationCommand,
				execute: OpenDriveConfiguration);
		}

		#endregion

		#region Initialization Methods

		/// <summary>
		/// Tries three sources in order: the stored "Language" setting, the translation engine's
		/// current culture, and finally the model whose culture name is "en". Any exception while
		/// reading the setting is swallowed, so the code falls through to the culture lookup.
		/// </summary>
		private void InitializeSelectedLanguage()
		{
			LanguageModel languageModel = null;

			try
			{ // From app setting
				languageModel = Languages.FirstOrDefault(x => x.Culture.TwoLetterISOLanguageName == item.FenriVo.Services.AppSettings.Get("Language"));

				if (languageModel != null)
				{
					SelectedLanguage = languageModel;
					return;
				}
			}
			catch
			{
			}

			// From current culture

			languageModel = Languages.FirstOrDefault(x => x.Culture.TwoLetterISOLanguageName == TranslationEngine.Engine.CurrentCulture.TwoLetterISOLanguageName);

			if (languageModel != null)
			{
				SelectedLanguage = languageModel;
				return;
			}

			// Fallback english

			SelectedLanguage = Languages.FirstOrDefault(x => x.Culture.Name == "en");
		}

		#endregion

		#region Regulator Connection

		private void DisconnectFromRegulator()
		{
			_service.Disconnect();
		}

		private void ConnectToRegulatorAUTO()
		{
			_service.Connect(ComDeviceType.DiscoverFirst, true);
		}

		private void ConnectToRegulatorLAB()
		{
			_service.ConnectLab(1, "userName", "passWord", "accessToken", true);
		}

		private void ConnectToRegulatorUSB()
		{
			_service.Connect(ComDeviceType.USB, true);
		}

		private void ConnectToRegulatorUDP()
		{
			_service.Connect(ComDeviceType.UDP, true);
		}

		private void ConnectToRegulatorCOM()
		{
			_service.Connect(ComDeviceType.COM, true);
		}

		#endregion

		#region Show Pages

		/// <summary>
		/// Disabled or locked areas are ignored. A page that belongs to a group becomes that
		/// group's SelectedPage, and the group becomes the SelectedArea. A group keeps its current
		/// page if that page is visible; otherwise its first visible page is chosen, which is null
		/// if no page is visible. Any other area, including null, is selected directly.
		/// </summary>
		private void ShowArea(FunctionalArea area)
		{
			if (area != null && !area.IsEnabled)
			{
				return;
			}

			if (area != null && area.IsLocked)
			{
				return;
			}

			var page = area as FunctionalPage;
			var group = area as FunctionalGroup;

			if (page != null && page.Group != null) // Is page, select parent
			{
				page.Group.SelectedPage = page;
				SelectedArea = page.Group;
			}
			else if (group != null)
			{
				if (group.SelectedPage?.IsVisible == true)
				{
					SelectedArea = group;
				}
				else
				{ // Select first visible child
					group.SelectedPage = group.Pages.FirstOrDefault(x => x.IsVisible);
					SelectedArea = group;
				}
			}
			else
			{ // Select element itself
				SelectedArea = area;
			}
		}

		/// <summary>
		/// Looks for the first area of type T in three places, in this order: directly in
		/// ParameterAreas, then inside the pages of parameter groups, then in PositioningAreas. If
		/// nothing matches, ShowArea(null) clears the selection.
		/// </summary>
		private void ShowArea<T>() where T : FunctionalArea
		{
			IEnumerable<FunctionalArea> areas = this.ParameterAreas;
			T area = this.ParameterAreas.OfType<T>().FirstOrDefault();

			if (area != null)
			{
				// Setting SelectedParameterArea first makes ShowLeftSidebarItem show that area's
				// default page. The ShowArea call that follows then replaces it with the requested
				// area, so the two steps must stay in this order.
				SelectedParameterArea = area;
				ShowArea(area);
				return;
			}

			foreach (var group in areas.OfType<FunctionalGroup>())
			{
				area = group.Pages.OfType<T>().FirstOrDefault();

				if (area != null)
				{
					SelectedParameterArea = group;
					ShowArea(area);
					return;
				}
			}

			areas = this.PositioningAreas;
			area = this.PositioningAreas.OfType<T>().FirstOrDefault();

			if (area != null)
			{
				SelectedPositioningArea = area;
				ShowArea(area);
				return;
			}

			ShowArea(null);
		}

		/// <summary>
		/// A locked area is opened only after the user confirms a caution message, where Yes is the
		/// Accept result and No is the Retry result. Unlocked or null areas do nothing.
		/// </summary>
		private void UnlockArea(FunctionalArea area)
		{
			if (area != null && area.IsLocked)
			{
				var message = new ErrorMessage("Title_Caution", "Warning_UnlockCommandLine")
				{
					Icon = MessageIcon.Warning,
					AcceptKey = "Button_Yes",
					RetryKey = "Button_No",
					HasRetryButton = true,
				};

				if (message.RunOnce() == MessageResult.Accept)
				{
					area.IsLocked = false;
					ShowArea(area);
				}
			}
		}

		#endregion

		#region Initiation

		private void ShowInitiationWizard(bool useNewWizard)
		{
			ShowArea(InitializationWizard);
		}

		private void ResetInitiationWizard()
		{
			InitializationWizard.Reset();
			ShowArea(InitializationWizard);
		}

		#endregion

		/// <summary>
		/// This is the central hook for selection side effects. SetContextualHelp reads
		/// SelectedPage, so RefreshSelectedPage has to run before it. Calibration is also mirrored
		/// into IsGuiDisabled here.
		/// </summary>
		protected override void OnPropertyChanged(PropertyName property)
		{
			if (property.Equals(() => IsCalibrating))
			{
				IsGuiDisabled = IsCalibrating;
			}

			if (property.Equals(() => SelectedArea))
			{
				RefreshSelectedPage();
				SetContextualHelp();
				SetActiveArea();
				ResetFocus();
			}

			if (property.Equals(() => SelectedParameterArea))
			{
				ShowLeftSidebarItem(SelectedParameterArea);
			}

			if (property.Equals(() => SelectedPositioningArea))
			{
				ShowLeftSidebarItem(SelectedPositioningArea);
			}

			base.OnPropertyChanged(property);
		}

		/// <summary>
		/// A plain area is shown as it is. For a group, the first page in Pages is shown regardless
		/// of visibility, and nothing happens when the group has no pages.
		/// </summary>
		private void ShowLeftSidebarItem(FunctionalArea area)
		{
			var group = area as FunctionalGroup;

			if(group == null)
			{
				ShowArea(area);
				return;
			}

			var defaultPage = group.Pages.FirstOrDefault();

			if (defaultPage != null)
			{
				ShowArea(defaultPage);
			}
		}

		/// <summary>
		/// Subscribed only to the currently selected area through HookAreaEvents. This refreshes
		/// the page and the help when a group switches its page without SelectedArea changing.
		/// </summary>
		private void OnAreaPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "SelectedPage")
			{
				RefreshSelectedPage();
				SetContextualHelp();
				ResetFocus();
			}
		}

		private void OnLoadingStarted(string messageKey)
		{
			IsLoading = true;
			// A null message key falls back to "Text_PleaseWait".
			LoadingMessage = new TranslatedString(messageKey ?? "Text_PleaseWait");
		}

		private void OnLoadingEnded()
		{
			IsLoading = false;
			LoadingMessage = null;
			// Re-runs canExecute checks, because the data-dependent commands may have changed
			// state after loading.
			CommandManager.InvalidateRequerySuggested();
		}

		private void OnDataLoaded()
		{
			// An unsupported controller is disconnected at once, and the clearance prompt below is
			// skipped.
			if (Model.ProductData.Controller != null && Model.ProductData.Controller.IsNotSupported)
			{
				_service.Disconnect();
				Message.Show("Error_ControllerNotSupported", "Title_Information", MessageButton.OK);
				return;
			}

			// If ClearanceTypeSelector is neither 1 nor 17 while ConnectionStatus is 1, the user
			// is asked to confirm, and accepting sets the selector to 17. Declining leaves the
			// value unchanged.
			if (Model.ClearanceTypeSelector.Value != 1
				&& Model.ClearanceTypeSelector.Value != 17
				&& Model.ConnectionStatus.Value == 1
				&& Message.Show("Confirm_UsePcControllerEnable", "Title_Information", MessageButton.YesNo, true) == MessageResult.Accept)
			{
				Model.ClearanceTypeSelector.Value = 17;
			}
		}

		private void OnDisconnected()
		{
			// After a disconnect, the view falls back to the Dashboard unless the current area is
			// the Dashboard, FileWizardPage or InitializationWizard.
			if (SelectedArea != Dashboard && SelectedArea != FileWizardPage && SelectedArea != InitializationWizard)
			{
				SelectedArea = Dashboard;
			}

			CommandManager.InvalidateRequerySuggested();
		}

		private void MainWindowClosing(object sender, CancelEventArgs e)
		{
			if (!_isApplicationClosing)
			{
				// Cancelling here keeps the window open while TryShutdownApplication decides. That
				// method closes the window again with _isApplicationClosing set once the user has
				// confirmed.
				e.Cancel = true;
				TryShutdownApplication();
			}
		}

		private void StatusWordChanged(object sender, PropertyChangedEventArgs e)
		{
			// This finishes the "lock regulator" shutdown path. After DisableController, the close
			// waits until a status update shows bit 12 cleared, and then CloseApplication() calls
			// Close again, which re-enters MainWindowClosing and TryShutdownApplication.
			if (e.PropertyName == "Values" && !Model.StatusWord.Values[12] && _isLockingRegulator)
			{
				CloseApplication();
			}
		}

		private void OnMovementStatusChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName != "Value")
			{
				return;
			}

			// IsCalibrating becomes true only when MovementStatus is 1 and Movement is 1, 2 or 11.
			// Through OnPropertyChanged, this also disables the GUI.
			bool isMoving = Model.MovementStatus.Value == 1;

			this.IsCalibrating = isMoving && (
				Model.Movement.Value == 1 ||
				Model.Movement.Value == 2 ||
				Model.Movement.Value == 11);
		}

		private bool UndockSidebarWindowCanExecute(FunctionalArea viewModel)
		{
			return DockedSidebarItems.Contains(viewModel);
		}

		/// <summary>
		/// The undocked window is placed at screen coordinates taken from the cursor. For a cursor
		/// at (500, 400), the window opens at Left 400 and Top 385 with a size of 300 by 500.
		/// </summary>
		private void UndockSidebarWindow(FunctionalArea viewModel)
		{
			DockedSidebarItems.Remove(viewModel);

			var mainWindow = WindowManager.MainWindow;
			var cursorPosition = mainWindow.PointToScreen(Mouse.GetPosition(null));

			var position = new WindowPosition
			{
				Left = cursorPosition.X - 100,
				Top = cursorPosition.Y - 15,
				Width = 300,
				Height = 500,
			};

			WindowManager.ShowWindow(viewModel, position);
		}

		/// <summary>
		/// Only sidebar item windows are redocked. The variable previousItem holds the first later
		/// item in SidebarItems that is still docked, and the window is inserted before it, so the
		/// original order is kept. Example: with docked [ActualValues, Oscilloscope], closing
		/// IOMonitor finds Oscilloscope at index 1 and gives [ActualValues, IOMonitor,
		/// Oscilloscope]. If no later item is docked, the window is appended.
		/// </summary>
		private void OnChildWindowClosed(object sender, WindowEventArgs e)
		{
			if (SidebarItems.Any(x => x == e.ViewModel))
			{
				var window = (FunctionalArea)e.ViewModel;

				int originalIndex = SidebarItems.IndexOf(window);
				int insertIndex = DockedSidebarItems.Count;

				var previousItem = SidebarItems
					.Where((x, i) => i > originalIndex)
					.FirstOrDefault(x => DockedSidebarItems.Contains(x));

				if (previousItem != null)
				{
					insertIndex = DockedSidebarItems.IndexOf(previousItem);
				}

				DockedSidebarItems.Insert(insertIndex, window);

				this.SelectedSidebarItem = window;
			}
		}

		/// <summary>
		/// HookAreaEvents and UnhookAreaEvents are paired by SetSelectedArea. Removing a new
		/// delegate instance works because delegate equality compares target and method.
		/// </summary>
		private void HookAreaEvents(FunctionalArea area)
		{
			if (area != null)
			{
				area.PropertyChanged += new PropertyChangedEventHandler(OnAreaPropertyChanged);
			}
		}

		private void UnhookAreaEvents(FunctionalArea area)
		{
			if (area != null)
			{
				area.PropertyChanged -= new PropertyChangedEventHandler(OnAreaPropertyChanged);
			}
		}

		private void SetSelectedLanguage(LanguageModel language)
		{
			_selectedLanguage = language;
			TranslationEngine.Engine.SetCulture(language.Culture);
			// The same two-letter code goes to the help resources, the object service and the
			// stored "Language" setting. The culture chosen here is therefore restored on the next
			// start by InitializeSelectedLanguage.
			Application.LoadHelpResources(language.Culture.TwoLetterISOLanguageName);
			_service.SetObjectServiceLanguage(language.Culture.TwoLetterISOLanguageName);

			if (SelectedPage != null)
			{
				SetContextualHelp();
			}

			item.FenriVo.Services.AppSettings.Set("Language", language.Culture.TwoLetterISOLanguageName);
		}

		/// <summary>
		/// The handler is unhooked before it is hooked, so selecting the same area again leaves
		/// exactly one subscription. Only a different previous area is deactivated, so reselecting
		/// an area keeps it active.
		/// </summary>
		private void SetSelectedArea(FunctionalArea area)
		{
			UnhookAreaEvents(SelectedArea);

			if (SelectedArea != null && SelectedArea != area)
			{
				SelectedArea.IsActive = false;
			}

			_selectedArea = area;

			HookAreaEvents(area);

			if (area != null && !area.IsActive)
			{
				area.IsActive = true;
			}
		}

		/// <summary>
		/// For a group, the page comes from the group's SelectedPage. For other areas, it is the
		/// area cast to a page, or null. HelpModel.StartAutoShowing runs on every refresh.
		/// </summary>
		private void RefreshSelectedPage()
		{
			var group = SelectedArea as FunctionalGroup;

			if (group != null)
			{
				SelectedPage = group.SelectedPage;
			}
			else
			{
				SelectedPage = SelectedArea as FunctionalPage;
			}

			HelpModel.StartAutoShowing();
		}

		/// <summary>
		/// When no page or help resource is present, null is passed, which clears the help
		/// document.
		/// </summary>
		private void SetContextualHelp()
		{
			FlowDocument helpDocument = null;

			if (SelectedPage?.HelpResource != null)
			{
				helpDocument = GetResource<FlowDocument>(SelectedPage.HelpResource);
			}

			ContextualHelp.SetHelpDocument(helpDocument);
		}

		private void SetActiveArea()
		{
			// Both flags can be false, for example for the Dashboard or the wizards. A group page
			// counts as active only when its group is contained in one of these lists.
			IsPositioningAreaActive = PositioningAreas.Contains(SelectedArea);
			IsParameterAreaActive = ParameterAreas.Contains(SelectedArea);
		}

		private void ResetFocus()
		{
			// Clears keyboard focus in the main window on the dispatcher after each navigation.
			Application.Dispatcher.Invoke(() =>
			{
				FocusManager.SetFocusedElement(System.Windows.Application.Current.MainWindow, null);
			});
		}

		private void OpenDriveConfiguration()
		{
			var configurationDialog = Application.Create<DriveConfigurationDialog>();
			configurationDialog.RunOnce();
		}

		private void OpenOfflineHelp()
		{
			// Reuses the help window's remembered position when one is set; otherwise the window
			// opens at 800 by 600.
			if (ContextualHelp.WindowPosition != null)
			{
				WindowManager.ShowWindow(ContextualHelp, ContextualHelp.WindowPosition);
			}
			else
			{
				WindowManager.ShowWindow(ContextualHelp, new Size(800, 600));
			}

			HelpModel.IsVisible = false;
		}

		private void OpenHelp()
		{
			// Only the "de" culture uses online help, searched by the current page's key. Every
			// other language opens the offline help window.
			if (SelectedLanguage.Culture.Name == "de")
			{
				HelpModel.OpenOnlineHelp(SelectedPage?.HelpSearchKey);
				HelpModel.IsVisible = false;
			}
			else
			{
				OpenOfflineHelp();
			}
		}

		/// <summary>
		/// Enabled only when ConnectionStatus is 1 and ClearanceTypeSelector is 1 or 17. With an
		/// active error, the toggle is still allowed while status bit 12 is set, so it can be used
		/// to disable but not to enable.
		/// </summary>
		private bool CanToggleAmplifierClearance()
		{
			if (Model.ConnectionStatus.Value == 1)
			{
				if (Model.ClearanceTypeSelector.Value == 1 || Model.ClearanceTypeSelector.Value == 17)
				{
					return !ErrorModel.HasError || Model.StatusWord.Values[12]; // If error and not enabled, user should not able to enable
				}
			}

			return false;
		}

		private void ToggleAmplifierClearance()
		{
			// Any set bit in ControllerLockStatus blocks the toggle and shows the lock message
			// instead.
			if (Model.ControllerLockStatus.Values.GetBitmask() > 0)
			{
				this.MessageModel.ShowControllerLockedMessage(Model.ControllerLockStatus);
				return;
			}

			// Status bit 12 clear leads to the enable path, and bit 12 set disables the
			// controller. Enabling requires the movement warning to be accepted and a known
			// controller. If the controller requires Din4, DigitalInputs[5] must be set, and if it
			// requires Din5, DigitalInputs[6] must be set. Otherwise a clearance error is shown.
			// Declining the warning does nothing.
			if (!Model.StatusWord.Values[12])
			{
				if (Application.ShowMovementWarning() == MessageResult.Accept)
				{
					if (Model.ProductData.Controller != null)
					{
						if (!Model.ProductData.Controller.RequiresDin4 || Model.DigitalInputs.Values[5])
						{
							if (!Model.ProductData.Controller.RequiresDin5 || Model.DigitalInputs.Values[6])
							{
								_service.EnableController();
								return;
							}
						}
					}

					this.MessageModel.ShowClearanceErrorMessage();
				}
			}
			else
			{
				_service.DisableController();
			}
		}

		/// <summary>
		/// This runs in two stages. If bit 12 is set with ClearanceTypeSelector 1 or 17, a None
		/// result keeps the app open. Accept starts locking and returns, and StatusWordChanged
		/// later closes the window. Retry ("close anyway") continues. Next, with valid data and a
		/// connection, the save dialog decides. A failed file save or any unlisted result aborts
		/// the shutdown.
		/// </summary>
		private async Task TryShutdownApplication()
		{
			if (Model.StatusWord.Values[12])
			{
				if (Model.ClearanceTypeSelector.Value == 1 || Model.ClearanceTypeSelector.Value == 17)
				{
					var message = new ErrorMessage("Title_Information", "Warning_RegulatorStillActive")
					{
						HasRetryButton = true,
						RetryKey = "Button_CloseAnyway",
						AcceptKey = "Button_LockRegulator",
					};

					message.RunOnce();

					if (message.Result == MessageResult.None)
					{
						return;
					}
					else if (message.Result == MessageResult.Accept && Model.StatusWord.Values[12])
					{
						_isLockingRegulator = true;
						_service.DisableController();

						return;
					}
				}
			}

			if (Model.HasValidData.Value && Model.ConnectionStatus.Value == 1)
			{
				var saveDialog = Application.Create<SaveProjectDialog>();

				switch (saveDialog.RunOnce())
				{
					case SaveProjectDialog.DialogResult.DoNotSave:
						break;
					case SaveProjectDialog.DialogResult.Save:
						await _service.SaveToController(false);
						break;
					case SaveProjectDialog.DialogResult.SaveFile:
						if (!await this.FileWizardPage.SaveToFile())
						{
							return;
						}
						break;
					default:
						return;
				}
			}

			this.CloseApplication(true);
		}

		/// <summary>
		/// Passing false resets both flags, so the Close below is cancelled by MainWindowClosing
		/// and goes through TryShutdownApplication. Passing true marks the shutdown as confirmed,
		/// so that Close is allowed.
		/// </summary>
		private async Task CloseApplication(bool isClosing = false)
		{
			if (isClosing)
			{
				_isApplicationClosing = true;
			}
			else
			{
				_isApplicationClosing = false;
				_isLockingRegulator = false;
			}

			// Task.Yield moves Close out of the current call. This matters when this method is
			// reached synchronously from inside the Closing handler.
			await Task.Yield(); // Prevent invalid operation exception
			WindowManager.MainWindow.Close();
		}

		private void MinimizeApplication()
		{
			WindowManager.MainWindow.WindowState = WindowState.Minimized;
		}

		private void MaximizeApplication()
		{
			// The command toggles between maximized and normal window states.
			if (WindowManager.MainWindow.WindowState != WindowState.Maximized)
			{
				WindowManager.MainWindow.WindowState = WindowState.Maximized;
			}
			else
			{
				WindowManager.MainWindow.WindowState = WindowState.Normal;
			}
		}

		private void ShowOscilloscope()
		{
			var oscilloscope = SidebarItems.OfType<ViewModels.SidebarItems.Oscilloscope>().FirstOrDefault();

			if (oscilloscope != null)
			{
				SelectedSidebarItem = oscilloscope;
			}
		}

		private void ClearAllErrors()
		{
			_service.ClearAllErrors();
		}

		private void DumpErrors()
		{
			_service.DumpErrors();
		}

		/// <summary>
		/// Errors from fetching or showing the error buffer are swallowed. The finally block
		/// restores the cursor on every path, including the failure path, which skips the reset
		/// inside try.
		/// </summary>
		private async void ShowErrors()
		{
			Mouse.OverrideCursor = Cursors.AppStarting;
			try
			{
				var errorDump = await _service.GetErrors();
				Mouse.OverrideCursor = null;

				WindowManager.ShowWindow(new ErrorBufferDialog(errorDump), new Size(800, 600));
			}
			catch (Exception)
			{
			}
			finally
			{
				Mouse.OverrideCursor = null;
			}
		}
	}
}
