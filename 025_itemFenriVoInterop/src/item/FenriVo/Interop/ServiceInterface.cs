using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Interop.DataDefinition;
using item.FenriVo.Interop.DataWrapper;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;

namespace item.FenriVo.Interop
{
    /// <summary>
    /// The controller service: owns the controller object service, the data wrappers bound to its
    /// objects and the front-end ranges of ObjectDescriber.
    /// </summary>
    public class ServiceInterface : IServiceInterface
    {
        private readonly IControllerCore _objectService;
        private readonly Dictionary<ComObjectType, IDataWrapper> _wrappers = new Dictionary<ComObjectType, IDataWrapper>();
        private readonly ObjectDescriber _objectDescriber;
        private MotorConfiguration _motorConfiguration;

        public event EventHandler Connected;

        public event EventHandler Disconnected;

        public ServiceInterface() : this(new ControllerCore.ControllerCore())
        {
        }

        public ServiceInterface(IControllerCore objectService)
        {
            _objectService = objectService;
            _objectDescriber = new ObjectDescriber(this, objectService);
        }

        public bool IsConnected { get; private set; }

        public void Connect(ComDeviceType deviceType, bool showErrors)
        {
            IsConnected = true;
            RefreshValues();
            _objectDescriber.Initialize();
            Connected?.Invoke(this, EventArgs.Empty);
        }

        public void Disconnect()
        {
            IsConnected = false;
            Disconnected?.Invoke(this, EventArgs.Empty);
        }

        public T GetComObjectValue<T>(ComObjectType objectId) => _objectService.GetComObjectValue<T>(objectId);

        public void WriteComObject(ComObjectType objectId, object value) => _objectService.WriteComObject(objectId, value);

        /// <summary>
        /// The motor mounting, bound to the controller's objects; one model for all callers.
        /// </summary>
        public MotorConfiguration GetMotorConfiguration()
        {
            if (_motorConfiguration == null)
            {
                _motorConfiguration = new MotorConfiguration
                {
                    AxisApplicationType = GetWrapper(ComObjectType.AxisApplicationType, () => new IntWrapper(ComObjectType.AxisApplicationType)),
                    TransmissionPosition = GetWrapper(ComObjectType.TransmissionPosition, () => new IntWrapper(ComObjectType.TransmissionPosition)),
                    IsDirectionInverted = new BoolData()
                };
                RefreshValues();
            }
            return _motorConfiguration;
        }

        public Task SetMotorConfiguration(int axisApplicationType, int motorSpot, bool isDirectionInverted)
        {
            return Task.Run(() =>
            {
                _objectService.WriteComObject(ComObjectType.AxisApplicationType, axisApplicationType);
                _objectService.WriteComObject(ComObjectType.TransmissionPosition, motorSpot);
                _objectService.WriteComObject(ComObjectType.MotorDirectionInverted, isDirectionInverted ? 1 : 0);
                RefreshValues();
            });
        }

        /// <summary>
        /// A motor on the left of the unit (spots UpperLeft, LowerLeft, Left: 1, 3, 5) turns the
        /// other way round than one on the right, for every axis application.
        /// </summary>
        public bool GetIsDirectionInverted(int axisApplicationType, int motorSpot)
        {
            return motorSpot == 1 || motorSpot == 3 || motorSpot == 5;
        }

        /// <summary>
        /// Reads every bound object from the controller into its wrapper.
        /// </summary>
        public void RefreshValues()
        {
            foreach (var wrapper in _wrappers.Values)
            {
                wrapper.ReadValues(_objectService.GetComObjectValue(wrapper.ObjectId));
            }
            if (_motorConfiguration != null)
            {
                _motorConfiguration.IsDirectionInverted.IsRefreshing = true;
                _motorConfiguration.IsDirectionInverted.Value = _objectService.GetComObjectValue<int>(ComObjectType.MotorDirectionInverted) != 0;
                _motorConfiguration.IsDirectionInverted.IsRefreshing = false;
            }
        }

        /// <summary>
        /// Writes the wrappers the user changed to the controller and reads back what it holds.
        /// </summary>
        public void WriteChanges()
        {
            foreach (var wrapper in _wrappers.Values)
            {
                if (((DataObject)wrapper).HasChanged)
                {
                    wrapper.WriteChanges(_objectService);
                    wrapper.ReadValues(_objectService.GetComObjectValue(wrapper.ObjectId));
                }
            }
        }

        internal DoubleWrapper GetDoubleWrapper(ComObjectType objectId) => GetWrapper(objectId, () => new DoubleWrapper(objectId));

        private T GetWrapper<T>(ComObjectType objectId, Func<T> create) where T : class, IDataWrapper
        {
            if (!_wrappers.TryGetValue(objectId, out var wrapper))
            {
                wrapper = create();
                _wrappers.Add(objectId, wrapper);
            }
            return wrapper as T;
        }
    }
}
