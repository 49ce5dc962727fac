using item.ControllerCore;
using item.FenriVo.Models;
using item.FenriVo.Models.Dashboard;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew;
using Microsoft.Win32;
using System.Linq.Expressions;
using System.Windows.Input;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Dashboard
{
    /// <summary>
    /// Der Assistent für die Übersichtsseite.
    /// </summary>
    public class DashboardWizard : WizardGroup
    {
        /// <summary>
        /// The three commands are resolved once as shared resources; each instance binds its own
        /// handlers to them in InitializeCommandBindings.
        /// </summary>
        private static readonly ICommand OpenRegulatorProjectCommand = GetResource<ICommand>("OpenRegulatorProjectCommand");
        private static readonly ICommand DisconnectFromRegulatorCommand = GetResource<ICommand>("DisconnectFromRegulatorCommand");
        private static readonly ICommand LoadFromFileCommand = GetResource<ICommand>("LoadFromFileCommand");
        private FunctionalPage OverviewPage;
        private FunctionalPage InitialOperationConnectionPage;
        private FunctionalPage OpenRegulatorProjectPage;
        private FunctionalPage ConnectionPage;
        private OpenFileDialog OpenFileDialog;
        private IServiceInterface _service;
        private bool _isInitializationState;
        private bool _isConnected;
        private bool _isConnecting;

        public bool IsInitializationState
        {
            get { return _isInitializationState; }
            set
            {
                _isInitializationState = value;
                OnPropertyChanged(() => IsInitializationState);
            }
        }

        /// <summary>
        /// Ist der FenriVo mit dem Regler verbunden?
        /// </summary>
        public bool IsConnected
        {
            get { return _isConnected; }
            set
            {
                _isConnected = value;
                OnPropertyChanged(() => IsConnected);
            }
        }

        public bool IsConnecting
        {
            get { return _isConnecting; }
            set
            {
                _isConnecting = value;
                OnPropertyChanged(() => IsConnecting);
            }
        }

        /// <summary>
        /// Datenmodell für den Assistent Übersicht
        /// </summary>
        public new global::item.FenriVo.Models.Dashboard.DashboardWizard Model
        {
            get { return (global::item.FenriVo.Models.Dashboard.DashboardWizard)base.Model; }
        }

        /// <summary>
        /// Der Assistent für die Übersichtsseite.
        /// </summary>
        public DashboardWizard(IServiceInterface service)
            : base(service.GetDashboardWizard())
        {
            _service = service;

            // Default Seite bedingt durch viele Übergänge festlegen
            SelectedPage = OverviewPage;

            // The pages must exist and be added before the refresh calls below, because
            // RefreshConnectionStatus always assigns SelectedPage to one of them.
            OverviewPage = Application.Create<Overview>();
            InitialOperationConnectionPage = Application.Create<InitialOperationNew.Connection>();
            OpenRegulatorProjectPage = Application.Create<OpenRegulatorProject>();
            ConnectionPage = Application.Create<Connection>();

            Pages.Add(OverviewPage);
            Pages.Add(InitialOperationConnectionPage);
            Pages.Add(OpenRegulatorProjectPage);
            Pages.Add(ConnectionPage);

            // The refreshes run before subscribing, so the wizard starts in the model's current
            // state and later changes arrive through OnModelChanged.
            RefreshInitializationState();
            RefreshConnectionStatus();
            Model.InitializationState.PropertyChanged += OnModelChanged;
            Model.ConnectionStatus.PropertyChanged += OnModelChanged;

            // Until this runs, the command resources have no handler in this wizard.
            InitializeCommandBindings();
        }

        /// <summary>
        /// Initialisiert die Handler für die Commands.
        /// </summary>
        private void InitializeCommandBindings()
        {
            CommandHandler.Register(OpenRegulatorProjectCommand, OpenRegulatorProject);
            CommandHandler.Register(DisconnectFromRegulatorCommand, DisconnectFromRegulator);
            CommandHandler.Register(LoadFromFileCommand, OpenFromFile);
        }

        /// <summary>
        /// Öffnet das Projekt auf dem Regler.
        /// </summary>
        private void OpenRegulatorProject()
        {
            // A status of 2 (connecting) matches neither branch, so a second click while
            // connecting starts no second Connect.
            if (IsConnected)  // Verbindung besteht, lade Projekt
            {
                Model.ConnectionStatus.Value = 1;  // Verwende Wert 1, nicht 2, da sonst DCM-Tacho falsch kalibriert wird
                _service.LoadFromController();
                SelectedPage = OpenRegulatorProjectPage;
            }
            else if (Model.ConnectionStatus.Value == 0)  // Verbindung besteht noch nicht -> verbinde mit allen
            {
                _service.Connect(ComDeviceType.Any, false);
            }
        }

        /// <summary>
        /// Trennt von der Verbindung zum Regler.
        /// </summary>
        private void DisconnectFromRegulator()
        {
            // Nothing happens when not connected.
            if (IsConnected)  // RST_ERR am Regler löst Kommunikationsverlust des PCs aus und Oberfläche bleibt im entsprechenden LayerState; ein Klick auf Close reagiert nicht mehr
            {
                _service.Disconnect();
                SelectedPage = OverviewPage;
            }
        }

        private void OpenFromFile()
        {
            // A new dialog is created on every call, so no previous file name or filter choice
            // carries over.
            OpenFileDialog = new OpenFileDialog()
            {
                FileName = "",
                DefaultExt = ".ims",
                Filter = "ims/imd Datei (*.ims;*.imd)|*.ims;*.imd|Alle Dateien (*.*)|*.*",
                FilterIndex = 1
            };

            bool? result = OpenFileDialog.ShowDialog();

            if (result == true)
            {
                // The project is opened from the file first and the service is then switched to
                // offline work, so the opened data is not tied to a controller connection.
                _service.OpenFromFile(OpenFileDialog.FileName, true, true, true);
                _service.WorkOffline();

                SelectedPage = OpenRegulatorProjectPage;
            }
        }

        /// <summary>
        /// Reagiert auf Eigenschaftensänderungen im ViewModel.
        /// </summary>
        protected override void OnPropertyChanged(TriniDat.AFW.Shared.PropertyName property)
        {
            // Da bei der Navigation von Seite -> Übersicht die Übersichtsseite ein Restart erfährt,
            // muss der Zustand der Seite aktulisiert werden.
            if (property.Equals(() => IsActive))
            {
                // RefreshConnectionStatus runs after Restart, so the connection status decides
                // which page is shown last.
                Restart();
                RefreshConnectionStatus();
            }

            // The base notification runs for every property, not only for IsActive.
            base.OnPropertyChanged(property);
        }

        private void OnModelChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // Only changes of Value matter; notifications for other properties of the model
            // objects are ignored.
            if (e.PropertyName != "Value")
                return;

            if (sender == Model.InitializationState)
                RefreshInitializationState();

            if (sender == Model.ConnectionStatus)
                RefreshConnectionStatus();
        }

        /// <summary>
        /// Prüft und setzt die korrekten Einstellungen auf einer Seite die dem Assistenten hinzugefügt wurde.
        /// </summary>
        protected override void OnPageAdded(FunctionalPage page)
        {
            page.HasHorizontalScrollBar = false;
            page.HasVerticalScrollBar = true;
        }

        /// <summary>
        /// Maps the model flag, where 0 means initializing, to a bool. Any nonzero value counts as
        /// not initializing, not only 1.
        /// </summary>
        private void RefreshInitializationState()
        {
            if (Model.InitializationState.Value == 0)  // 0 = true and if 1 = false
            {
                IsInitializationState = true;
            }
            else
            {
                IsInitializationState = false;
            }
        }

        /// <summary>
        /// Maps ConnectionStatus to the flags and the page: 1 connected, 2 connecting, 0 not
        /// connected. Every branch sets SelectedPage.
        /// </summary>
        private void RefreshConnectionStatus()
        {
            if (Model.ConnectionStatus.Value == 1)  // 1 = Connected/Active
            {
                SelectedPage = OpenRegulatorProjectPage;
                IsConnected = true;
                IsConnecting = false;
            }
            else if (_isConnecting && Model.ConnectionStatus.Value == 0)
            {
                IsConnected = false;
                IsConnecting = false;

                SelectedPage = ConnectionPage;
            }
            else if (Model.ConnectionStatus.Value == 2)  // 2 = Connecting
            {
                IsConnected = false;
                IsConnecting = true;

                SelectedPage = ConnectionPage;
            }
            else  // 0 = Not Connected
            {
                IsConnected = false;
                IsConnecting = false;

                SelectedPage = OverviewPage;
            }
        }
    }
}
