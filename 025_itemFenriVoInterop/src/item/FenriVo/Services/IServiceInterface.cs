/*
 * Declares the one service the view models use to reach the controller: connecting by device type
 * or to a lab axis, working offline and disconnecting, reading and writing controller objects by
 * ComObjectType, and handing out the models bound to controller values. It also carries the drive,
 * file, error, firmware, oscilloscope, fieldbus and command-line operations. Changes reach callers
 * through the events rather than through return values, so a view model subscribes to them to
 * learn of updates. Most operations return Task and are awaited. Several come in pairs that a
 * caller uses together, such as Subscribe and Unsubscribe, SubscribeTelegram and
 * UnsubscribeTelegram, and StartFirmwareUpdate with its progress and cancel members.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Models;
using item.FenriVo.Models.CommandLine;
using item.FenriVo.Models.Dashboard;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.Downloads;
using item.FenriVo.Models.InitialOperation;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Models.Parameters.Interop;
using item.FenriVo.Models.Parameters.IO;
using item.FenriVo.Models.Parameters.Motor;
using item.FenriVo.Models.Parameters.Safety;
using item.FenriVo.Models.Positioning;
using item.FenriVo.Models.SidebarItems;

namespace item.FenriVo.Services
{
    /// <summary>
    /// The controller service the view models call: connection, the models bound to the controller
    /// objects, and the controller's commands.
    /// </summary>
    public interface IServiceInterface
    {
        event Action Connected;

        event Action Disconnected;

        /// <summary>
        /// LoadingStarted carries one string and LoadingEnded carries nothing, so a handler can
        /// only match an end to the latest start.
        /// </summary>
        event Action<string> LoadingStarted;

        event Action LoadingEnded;

        event Action DataLoaded;

        /// <summary>
        /// These two events push the same telegram data that GetTelegramStructure,
        /// EditTelegramStructure and SubscribeTelegram work with below.
        /// </summary>
        event Action<TelegramEventArgs> TelegramUpdated;

        event Action<TelegramStructure> TelegramStructureChanged;

        /// <summary>
        /// Each RegisterChangedInfo holds an index, a sub-index and a CommandLineResult, which is
        /// the same shape ReadVariableObject returns.
        /// </summary>
        event Action<RegisterChangedInfo> RegisterUpdated;

        bool IsConnected { get; }

        int IdentMOKError { get; }

        /// <summary>
        /// Connect picks the link by ComDeviceType, while ConnectLab takes an axis number with a
        /// user name, password and access token.
        /// </summary>
        void Connect(ComDeviceType deviceType, bool showErrors);

        void ConnectLab(int axis, string userName, string password, string accessToken, bool showErrors);

        void Disconnect();

        void WorkOffline();

        void SetObjectServiceLanguage(string languageCode);

        /// <summary>
        /// The caller picks T at each call, and WriteComObject takes its value as object, so
        /// neither member checks the type at compile time.
        /// </summary>
        T GetComObjectValue<T>(ComObjectType objectId);

        void WriteComObject(ComObjectType objectId, object value);

        // Models

        StatusModel GetStatusModel();

        /// <summary>
        /// Models such as BasicConfiguration expose their values as DataObject wrappers (IntData,
        /// DoubleData and others) that carry HasChanged and raise PropertyChanged.
        /// </summary>
        Models.Dashboard.DashboardWizard GetDashboardWizard();

        Models.InitialOperationNew.Connection GetConnectionNew();

        ControllerEnableSettings GetControllerEnableSettings();

        DrivePrerequisites GetDrivePrerequisites();

        RegulatorCalibration GetRegulatorCalibrationNew();

        ReferenceDriveSettings GetReferenceDriveSettings();

        MotorConfiguration GetMotorConfiguration();

        Models.ComponentSelection GetComponentSelectionModel();

        BasicConfiguration GetBasicConfiguration();

        DriveConfiguration GetDriveConfiguration();

        Models.FileWizard.FileWizard GetFileWizard();

        Models.FileWizard.SystemReport GetSystemReport();

        ProjectInfo GetProjectInfo();

        Models.Positioning.ReferenceDrive GetReferenceDrive();

        TestDrive GetTestDrive();

        ActualValues GetActualValues();

        Oscilloscope GetOscilloscope();

        Models.Parameters.IO.AnalogInput GetAnalogInput();

        Models.Parameters.IO.AnalogOutput GetAnalogOutput();

        Models.Parameters.IO.DigitalInput GetDigitalInput();

        DigitalOutput GetDigitalOutput();

        Models.Parameters.Motor.AngleTransmitter GetAngleTransmitter();

        Models.Parameters.Motor.BrakingResistance GetBrakingResistance();

        Models.Parameters.Motor.CommandLine GetCommandLine();

        Models.Parameters.Motor.PowerFactorControl GetPowerFactorControl();

        MotorBrake GetMotorBrake();

        Platform GetPlatform();

        Regulator GetRegulator();

        RegulatorUnlock GetRegulatorUnlock();

        SafetyParameters GetSafetyParameters();

        SafetyModule GetSafetyModule();

        SafetyMonitoring GetSafetyMonitoring();

        ErrorManagement GetErrorManagement();

        Models.Parameters.Interop.Profibus GetProfibus();

        CANOpen GetCANOpen();

        Ethernet GetEthernet();

        MotorData GetCurrentMotor();

        // Components and motor

        Task ApplySelectedComponents(string imdFileName, bool isCantileverAxis);

        /// <summary>
        /// The four component numbers match the four Selected fields of ComponentSelection, where 0
        /// means none.
        /// </summary>
        Task ApplyChangedComponents(int linearUnit, int gearBox, int motor, int limitSwitch, bool isCantileverAxis);

        void ApplyLimitSwitch(int limitSwitch);

        Task SetMotorConfiguration(int axisApplicationType, int motorSpot, bool isDirectionInverted);

        /// <summary>
        /// This takes the same two keys as SetMotorConfiguration: an application type and a motor
        /// spot.
        /// </summary>
        bool GetIsDirectionInverted(int axisApplicationType, int motorSpot);

        // Drive

        Task EnableController();

        Task DisableController();

        void DeactivateAllBusSystems();

        /// <summary>
        /// Unlike the other drive commands it returns a LogErrorCodes value that callers must
        /// inspect. showErrors defaults to false.
        /// </summary>
        Task<LogErrorCodes> SendMovementCommand(MovementMode mode, double position, double speed, double acceleration, bool showErrors = false);

        Task SetZeroPoint(double position, ReferenceMethod method, bool save);

        Task SaveNullPointInEncoder();

        Task LoadNullPointFromEncoder();

        Task DeleteNullPointFromEncoder();

        // Files and settings

        Task LoadFromController();

        /// <summary>
        /// showProgress defaults to true, so a caller that wants no progress display passes false.
        /// </summary>
        Task SaveToController(bool showProgress = true);

        Task SaveAndResetController();

        Task SaveToSDCard();

        Task ReadFromSDCard();

        Task ResetController();

        Task ResetControllerDefaults();

        Task ResetAndOpenImdFile(string fileName);

        Task SaveToFile(string fileName);

        /// <summary>
        /// By default parameters and positions are loaded and components are not, so loadComponents
        /// has to be set explicitly.
        /// </summary>
        Task OpenFromFile(string fileName, bool loadParameters = true, bool loadPositions = true, bool loadComponents = false);

        /// <summary>
        /// Because the work is passed as a Func&lt;Task&gt;, it starts only when ExecuteLoading
        /// invokes it, not when the caller builds the lambda.
        /// </summary>
        Task ExecuteLoading(string messageKey, Func<Task> action);

        Task<IEnumerable<PositionEntry>> GetModifiedPositions();

        // Errors

        void ClearAllErrors();

        void DumpErrors();

        Task<ErrorDump> GetErrors();

        // Firmware and system

        Task<int> StartFirmwareUpdate(string fileName);

        int GetFirmwareUpdateProgress();

        void CancelFirmwareUpdate();

        string GetDriverInfo();

        // Oscilloscope

        void Subscribe(DataObject dataObject, int interval, bool isFast);

        void Unsubscribe(DataObject dataObject);

        Task<double> GetDoubleValueForOscilloscope(DataObject dataObject);

        Task<uint> GetUintValueForOscilloscope(DataObject dataObject);

        // Fieldbus

        Task RefreshProfibus(bool hasProfinet);

        Task<int> SetProfibusFeedConstant(double value);

        IEnumerable<ProfiBusPNUDescription> GetPossiblePNUs();

        Task<TelegramStructure> GetTelegramStructure(ProfiBusTelegramType telegramType);

        /// <summary>
        /// This is synchronous, unlike GetTelegramStructure. TelegramStructureChanged is the event
        /// that carries a TelegramStructure.
        /// </summary>
        void EditTelegramStructure(ProfiBusTelegramType telegramType, int slot, ProfiBusPNU pnu, int subIndex);

        void SubscribeTelegram();

        void UnsubscribeTelegram();

        // Command line

        Task<CommandLineResult> ReadVariableObject(short index, byte subIndex);

        /// <summary>
        /// The whole CommandLineInput is passed, so Size and WriteDirectly travel together with the
        /// index and the value.
        /// </summary>
        Task WriteVariableObject(CommandLineInput input);
    }
}
