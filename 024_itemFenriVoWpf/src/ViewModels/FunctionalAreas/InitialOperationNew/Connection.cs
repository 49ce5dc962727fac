/*
 * Drives the connection step of a wizard. It offers a USB entry and an RS232 entry, sends a
 * connect request for the chosen device type through the service, and mirrors the model's
 * connection device and status onto those entries. The service's Connected and Disconnected events
 * revalidate the page: it finishes once a connection exists and becomes available again after a
 * disconnect. Changes to the model's ConnectionStatus value rebuild the entries' status, selected
 * and connected flags.
 */
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System;
using System.Collections.ObjectModel;
using System.Windows.Input;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class Connection : WizardPage
    {
        /// <summary>
        /// Resolved once and shared by every instance; each constructor registers its own handler
        /// for it in InitializeCommandBindings.
        /// </summary>
        private static readonly ICommand WizardPageConnectCommand = GetResource<ICommand>("ConnectCommand");

        public ObservableCollection<ConnectionDevice> ConnectionDevices { get; private set; }

        public new Models.InitialOperationNew.Connection Model => (Models.InitialOperationNew.Connection)base.Model;

        IServiceInterface _service;

        public Connection(IServiceInterface service) : base(service.GetConnectionNew())
        {
            _service = service;
            // One handler serves both events, since in either case the page must recheck
            // IsConnected and requery the connect command.
            _service.Connected += ConnectionChanged;
            _service.Disconnected += ConnectionChanged;

            Title = new TranslatedString("Title_Start");
            HelpSearchKey ="Help_Connection";
            HelpResource = "InitialOperationConnectionHelp";
            
            ConnectionDevices = new ObservableCollection<ConnectionDevice>();
            // Each entry carries its ComDeviceType, which SetDeviceStatus compares by integer
            // value with Model.ConnectionDevice.Value.
            ConnectionDevices.Add(new ConnectionDevice(new TranslatedString("Text_USB"), ComDeviceType.Usb, GetResource<object>("UsbGeometry")));
            ConnectionDevices.Add(new ConnectionDevice(new TranslatedString("Text_RS232"), ComDeviceType.Serial, GetResource<object>("Rs232Geometry")));
            
            Model.ConnectionStatus.PropertyChanged += ConnectionStatusChanged;
            // Runs once up front so the entries reflect the model's current status before any
            // change event arrives.
            SetDeviceStatus();

            InitializeCommandBindings();

            IsSelectable = true;
        }

        private void InitializeCommandBindings()
        {
            // The command parameter is the ComDeviceType of the chosen entry, and the handler
            // passes it to the service together with true.
            CommandHandler.Register<ComDeviceType>(  WizardPageConnectCommand  ,  ConnectCanExecute  ,  (device)  =>  {  _service.Connect(device, true);  }  );
        }

        private bool ConnectCanExecute(ComDeviceType parameter)
        {
            // Connecting is offered only while no connection exists; ConnectionChanged requeries
            // this after every connect or disconnect.
            return !_service.IsConnected;
        }

        private void ConnectionStatusChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            // nameof yields just "Value", so only changes to the Value property of the status
            // object trigger a refresh.
            if (e.PropertyName.Equals(nameof(Model.ConnectionStatus.Value)))
            {
                SetDeviceStatus();
            }
        }

        private void ConnectionChanged()
        {
            // Validation runs first so that IsValidated reflects the service state that has just
            // changed.
            ValidateData();

            if (IsValidated)
            {
                OnFinished();
                // After a disconnect, ValidateData sets IsAvailable back to true, so the page
                // becomes reachable again.
                IsAvailable = false;
            }

            // Makes WPF re-evaluate ConnectCanExecute so the connect command picks up the new
            // IsConnected value.
            CommandManager.InvalidateRequerySuggested();
        }

        private void SetDeviceStatus()
        {
            foreach (var item in ConnectionDevices)
            {
                // Every entry is reset first, so only the entry matching Model.ConnectionDevice
                // keeps a status. Example: with the USB value and status InProgress, USB ends up
                // selected but not connected, and RS232 stays Undefined with all flags false.
                item.ConnectionStatus = ComStatus.Undefined;
                item.IsConnected = false;
                item.IsSelected = false;
                if ((int)item.Type == Model.ConnectionDevice.Value)
                {
                    item.ConnectionStatus = (ComStatus)Model.ConnectionStatus.Value;
                    // Statuses other than InProgress and Connected keep the copied status but
                    // leave the entry unselected and not connected.
                    if (item.ConnectionStatus == ComStatus.InProgress)
                    {
                        item.IsSelected = true;
                    }
                    else if (item.ConnectionStatus == ComStatus.Connected)
                    {
                        item.IsConnected = true;
                        item.IsSelected = true;
                    }
                }
            }
        }

        public override void ValidateData()
        {
            IsValidated = _service.IsConnected;
            // ValidateData only ever raises IsAvailable; ConnectionChanged lowers it once the page
            // has finished.
            if (!IsValidated)
            {
                IsAvailable = true;
            }
        }

        public override void Reset()
        {
            ValidateData();
        }

        protected override void OnActivated()
        {
            ValidateData();
        }
    }
}
