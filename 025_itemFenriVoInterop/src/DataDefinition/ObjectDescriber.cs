/*
 * Attaches front-end minimum and maximum bounds to numeric controller objects and keeps the bounds
 * that depend on other objects current. The constructor registers one RangeDefinition per target,
 * builds a lookup from each source object to the definitions that depend on it, and subscribes to
 * the controller's change event. Initialize pushes every definition's bounds once through the
 * double wrappers from the service interface. After that, each change to a source object
 * recomputes only the definitions that list it. Bounds are given as lambdas, so they read the
 * controller's current values at the moment they are applied.
 */
using item.ControllerCore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace item.FenriVo.Interop.DataDefinition
{
    public class ObjectDescriber
    {
        /// <summary>
        /// Source of the per-object double wrappers that receive the computed bounds.
        /// </summary>
        private readonly ServiceInterface _serviceInterface;
        /// <summary>
        /// Supplies both the current object values read by GetValue and the ComObjectChanged event
        /// that triggers recomputation.
        /// </summary>
        private readonly item.ControllerCore.IControllerCore _objectService;

        /// <summary>
        /// Holds one definition per target object; Dictionary.Add in AddRangeDefinition throws if
        /// the same target is registered a second time.
        /// </summary>
        private readonly Dictionary<ComObjectType, RangeDefinition> _definitions = new Dictionary<ComObjectType, RangeDefinition>();
        /// <summary>
        /// Reverse lookup built once by BuildIndex: the key is an object that other bounds are
        /// computed from, and the value is every definition that lists it as a dependency.
        /// </summary>
        private readonly Dictionary<ComObjectType, List<RangeDefinition>> _index = new Dictionary<ComObjectType, List<RangeDefinition>>();

        /// <summary>
        /// Targets whose bounds are being applied right now from ObjectChanged, used to skip a
        /// target that is already mid-refresh.
        /// </summary>
        private ISet<ComObjectType> _refreshingObjects = new HashSet<ComObjectType>();

        public ObjectDescriber(ServiceInterface serviceInterface, item.ControllerCore.IControllerCore objectService)
        {
            _serviceInterface = serviceInterface;
            _objectService = objectService;

            // Order matters: the index is built from the definitions, so they must exist first,
            // and the handler is attached only after the index is complete because ObjectChanged
            // reads it.
            AddDefinitions();
            BuildIndex();
            // Bounds are not applied here; a caller must still call Initialize to push the initial
            // values.
            _objectService.ComObjectChanged += ObjectChanged;
        }

        /// <summary>
        /// Applies every registered definition once, whether or not it has dependencies, so fixed
        /// and computed bounds are both set up front; later updates arrive only through
        /// ObjectChanged. Each calculation reads controller values rather than other bounds, so the
        /// dictionary's enumeration order does not affect the results.
        /// </summary>
        public void Initialize()
        {
            foreach (var definition in _definitions.Values)
            {
                ApplyDefinition(definition);
            }
        }

        /// <summary>
        /// Registers the bound table. Passing a lambda does not evaluate it, so any value read
        /// inside through GetValue is the one current whenever that lambda is later invoked.
        /// </summary>
        private void AddDefinitions()
        {
            AddRangeDefinition(ComObjectType.AlarmRecordingSize).WithMinimum(() => 0).WithMaximum(() => 32000);
            AddRangeDefinition(ComObjectType.AlarmRecordingMaxEntries).WithMinimum(() => 0).WithMaximum(() => 32000);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputPulsesPerUnit).WithMinimum(() => 0).WithMaximum(() => 10);
            AddRangeDefinition(ComObjectType.CanOpenLength).WithMinimum(() => 1).WithMaximum(() => 127);
            AddRangeDefinition(ComObjectType.CanOpenRotationAngle).WithMinimum(() => -180).WithMaximum(() => 180);
            AddRangeDefinition(ComObjectType.CanOpenSyncTime).WithMinimum(() => 0).WithMaximum(() => 300000);
            // Trigger point bounds scale with the pulses-per-unit value, which is also named as a
            // dependency, so a change to it recomputes these four ranges. Example: with pulses per
            // unit 10, the minimum is 0.003 × 10 = 0.03 and the maximum is 2000000 × 1.06066017 ×
            // 10 ≈ 21213203.4. With pulses per unit 0, both bounds are 0.
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerPoints1).WithMinimum(() => 0.003 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithMaximum(() => 2000000 * 1.06066017 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithDependency(ComObjectType.CompareDigitalOutputPulsesPerUnit);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerPoints2).WithMinimum(() => 0.003 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithMaximum(() => 2000000 * 1.06066017 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithDependency(ComObjectType.CompareDigitalOutputPulsesPerUnit);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerPoints3).WithMinimum(() => 0.003 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithMaximum(() => 2000000 * 1.06066017 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithDependency(ComObjectType.CompareDigitalOutputPulsesPerUnit);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerPoints4).WithMinimum(() => 0.003 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithMaximum(() => 2000000 * 1.06066017 * GetValue(ComObjectType.CompareDigitalOutputPulsesPerUnit)).WithDependency(ComObjectType.CompareDigitalOutputPulsesPerUnit);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerLength).WithMinimum(() => 0).WithMaximum(() => 50000);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerLength2).WithMinimum(() => 0).WithMaximum(() => 50000);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerLength3).WithMinimum(() => 0).WithMaximum(() => 50000);
            AddRangeDefinition(ComObjectType.CompareDigitalOutputTriggerLength4).WithMinimum(() => 0).WithMaximum(() => 50000);
            AddRangeDefinition(ComObjectType.DetectDeviceAccelerationThreshold).WithMinimum(() => 0.05).WithMaximum(() => 32);
            AddRangeDefinition(ComObjectType.DetectDeviceSpeedThreshold).WithMinimum(() => 0.1).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.DetectMovementForceDistance).WithMinimum(() => 0.01).WithMaximum(() => 4096);
            AddRangeDefinition(ComObjectType.DetectMovementForceTorque).WithMinimum(() => 0.21).WithMaximum(() => 853.61);
            AddRangeDefinition(ComObjectType.DetectMovementForceTorqueTol).WithMinimum(() => 0.21).WithMaximum(() => 50);
            AddRangeDefinition(ComObjectType.DigitalInputFilterMaxEventsCount).WithMinimum(() => 0).WithMaximum(() => 64);
            // Some entries chain only one bound; if a calculation stays null, ApplyDefinition
            // leaves that wrapper bound untouched.
            AddRangeDefinition(ComObjectType.DigitalInputFilterMinEventsCount).WithMinimum(() => 0);
            AddRangeDefinition(ComObjectType.DigitalInputFilterValidLength).WithMaximum(() => 0);
            AddRangeDefinition(ComObjectType.DigitalInputRisingEdgeFilterWidth).WithMinimum(() => 0).WithMaximum(() => 100000);
            AddRangeDefinition(ComObjectType.DynamicsScaleAccelerationRate).WithMinimum(() => 0.0312).WithMaximum(() => 0.2);
            AddRangeDefinition(ComObjectType.DynamicsScaleDecelerationRate).WithMinimum(() => 1).WithMaximum(() => 16);
            AddRangeDefinition(ComObjectType.DynamicsScaleJerkRate).WithMinimum(() => 1).WithMaximum(() => 16);
            AddRangeDefinition(ComObjectType.DynamicsScaleMaximumJerkRate).WithMinimum(() => 1).WithMaximum(() => 64);
            AddRangeDefinition(ComObjectType.FastStop01SpeedLimit).WithMinimum(() => -100).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.FastStop01AccelerationLimit).WithMinimum(() => 1).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.FastStop02SpeedLimit).WithMinimum(() => -100).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.FastStop02AccelerationLimit).WithMinimum(() => 1).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.FastStop03SpeedLimit).WithMinimum(() => -100).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.FastStop03AccelerationLimit).WithMinimum(() => 1).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.HallPositionDelay).WithMinimum(() => 0).WithMaximum(() => 1000);

            // Maps an analog output usage mode, passed as an int and cast to
            // AnalogOutputUsageMode, to the lowest allowed high limit. Modes not listed, including
            // any integer with no matching enum member, fall to the default and yield 0.
            var analogOutputMinimum = new Func<int, double>((usage) =>
            {
                switch ((AnalogOutputUsageMode)usage)
                {
                    case AnalogOutputUsageMode.SpeedReduction: return 1;
                    case AnalogOutputUsageMode.Position: return 1;
                    case AnalogOutputUsageMode.PositionErrorValue: return 0.06;
                    case AnalogOutputUsageMode.PositionMinMax: return 0.06;
                    case AnalogOutputUsageMode.PositionWarningEnvelope: return 0.06;
                    case AnalogOutputUsageMode.PositionGeneral: return 0.06;
                    case AnalogOutputUsageMode.PositionAligned: return 0.06;
                    case AnalogOutputUsageMode.Speed: return 20;
                    case AnalogOutputUsageMode.CoordinatedMovementStatus: return 1;
                    case AnalogOutputUsageMode.MaxAppliedPhaseCurrent: return 1;
                    case AnalogOutputUsageMode.Torque: return 10;
                    default: return 0;
                }
            });

            // Upper counterpart of analogOutputMinimum, keyed by the same modes. Example: for
            // Speed the range becomes 20 to 512, and for Torque 10 to 1000; an unlisted mode gives
            // a range of 0 to 0.
            var analogOutputMaximum = new Func<int, double>((usage) =>
            {
                switch ((AnalogOutputUsageMode)usage)
                {
                    case AnalogOutputUsageMode.SpeedReduction: return 500;
                    case AnalogOutputUsageMode.Position: return 500;
                    case AnalogOutputUsageMode.PositionErrorValue: return 14.14;
                    case AnalogOutputUsageMode.PositionMinMax: return 14.14;
                    case AnalogOutputUsageMode.PositionWarningEnvelope: return 14.14;
                    case AnalogOutputUsageMode.PositionGeneral: return 14.14;
                    case AnalogOutputUsageMode.PositionAligned: return 14.14;
                    case AnalogOutputUsageMode.Speed: return 512;
                    case AnalogOutputUsageMode.CoordinatedMovementStatus: return 256;
                    case AnalogOutputUsageMode.MaxAppliedPhaseCurrent: return 256;
                    case AnalogOutputUsageMode.Torque: return 1000;
                    default: return 0;
                }
            });


            // The usage mode is read as a double and cast to int, which truncates toward zero
            // before the switch. Each limit depends only on its own output's usage mode, so a
            // change to mode 1 recomputes only AnalogOutput1LimitHigh.
            AddRangeDefinition(ComObjectType.AnalogOutput1LimitHigh).WithMinimum(() => analogOutputMinimum((int)GetValue(ComObjectType.AnalogOutput1UsageMode))).WithMaximum(() => analogOutputMaximum((int)GetValue(ComObjectType.AnalogOutput1UsageMode))).WithDependency(ComObjectType.AnalogOutput1UsageMode);
            AddRangeDefinition(ComObjectType.AnalogOutput2LimitHigh).WithMinimum(() => analogOutputMinimum((int)GetValue(ComObjectType.AnalogOutput2UsageMode))).WithMaximum(() => analogOutputMaximum((int)GetValue(ComObjectType.AnalogOutput2UsageMode))).WithDependency(ComObjectType.AnalogOutput2UsageMode);
            AddRangeDefinition(ComObjectType.AnalogOutput1ScalingValueMin).WithMinimum(() => 0).WithMaximum(() => 10);
            AddRangeDefinition(ComObjectType.AnalogOutput2ScalingValueMin).WithMinimum(() => 0).WithMaximum(() => 10);

            AddRangeDefinition(ComObjectType.GearRatioNominatorM).WithMinimum(() => 0).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.GearRatioN).WithMinimum(() => -10000).WithMaximum(() => 10000);
            AddRangeDefinition(ComObjectType.HallJerkAddPosition).WithMinimum(() => -10.56).WithMaximum(() => 10.56);
            AddRangeDefinition(ComObjectType.HallJerkAddPercentage).WithMinimum(() => 0).WithMaximum(() => 10);
            AddRangeDefinition(ComObjectType.HallJerkStopPercentage).WithMinimum(() => 0).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.HallJerkStopPosition).WithMinimum(() => -10.56).WithMaximum(() => 10.56);
            AddRangeDefinition(ComObjectType.HallJerkStartPercentage).WithMinimum(() => 0).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.HallJerkStartPosition).WithMinimum(() => -10.56).WithMaximum(() => 10.56);
            AddRangeDefinition(ComObjectType.HallJerkScale).WithMinimum(() => -10).WithMaximum(() => 10);
            AddRangeDefinition(ComObjectType.HallJerkTime).WithMinimum(() => 0).WithMaximum(() => 10);
            AddRangeDefinition(ComObjectType.HallVelocityLowPassFilterFrequency).WithMinimum(() => 0.21).WithMaximum(() => 50);
            AddRangeDefinition(ComObjectType.HomingSpeedPosition).WithMinimum(() => 0);
            AddRangeDefinition(ComObjectType.HomingSpeedSwitch).WithMaximum(() => 0);
            AddRangeDefinition(ComObjectType.IOImpulsesMode1TimeParameter).WithMinimum(() => 0).WithMaximum(() => 9830.25);
            AddRangeDefinition(ComObjectType.IOImpulsesMode2TimeParameter).WithMinimum(() => 0).WithMaximum(() => 5000);
            AddRangeDefinition(ComObjectType.IOImpulsesMode2PositionParameter).WithMinimum(() => -150).WithMaximum(() => 150);
            AddRangeDefinition(ComObjectType.IOImpulsesMode4TimeParameter).WithMinimum(() => 1).WithMaximum(() => 100000);
            AddRangeDefinition(ComObjectType.IOImpulsesMode4PositionParameter).WithMinimum(() => -100000).WithMaximum(() => -1);
            AddRangeDefinition(ComObjectType.IOImpulsesMode5TimeParameter).WithMinimum(() => 0).WithMaximum(() => 9830.25);
            AddRangeDefinition(ComObjectType.IoImpulseWidth).WithMinimum(() => 0).WithMaximum(() => 65535);
            AddRangeDefinition(ComObjectType.IoImpulseInterval).WithMinimum(() => 0).WithMaximum(() => 60000);
            AddRangeDefinition(ComObjectType.IoImpulsePrescaler).WithMinimum(() => 1).WithMaximum(() => 127);
            AddRangeDefinition(ComObjectType.LineInputFilterMaxTimeDiff).WithMinimum(() => 0).WithMaximum(() => 126);
            AddRangeDefinition(ComObjectType.LimitSwitchLimitSwitchSpeed1).WithMinimum(() => 0).WithMaximum(() => 1000000);
            AddRangeDefinition(ComObjectType.LimitSwitchLimitSwitchSpeed2).WithMinimum(() => -1000000).WithMaximum(() => 0);
            AddRangeDefinition(ComObjectType.LimitSwitchMaxSpeed).WithMinimum(() => 0).WithMaximum(() => 1000000);
            AddRangeDefinition(ComObjectType.MaxAppliedPhaseCurrentCurrentPercentage).WithMinimum(() => 0).WithMaximum(() => 100);
            AddRangeDefinition(ComObjectType.MaximumTorqueThreshold).WithMinimum(() => 0).WithMaximum(() => 200);
            AddRangeDefinition(ComObjectType.MechanicsDelay).WithMinimum(() => 20).WithMaximum(() => 150);
            AddRangeDefinition(ComObjectType.MechanicsDelay2).WithMinimum(() => 20).WithMaximum(() => 150);
            AddRangeDefinition(ComObjectType.MotorOverLoadI2TMaximalPeakCurrent).WithMinimum(() => 10).WithMaximum(() => 1000);
            AddRangeDefinition(ComObjectType.PositionStepperMargin).WithMinimum(() => 0).WithMaximum(() => 300000);
            AddRangeDefinition(ComObjectType.PulseOutputMaxPositionError).WithMinimum(() => 0).WithMaximum(() => 300000);
            AddRangeDefinition(ComObjectType.PulseOutputMinPositionError).WithMinimum(() => 0).WithMaximum(() => 300000);
            AddRangeDefinition(ComObjectType.PulseOutputMaxTriggerDelayed).WithMinimum(() => 0).WithMaximum(() => 300000);
        }

        /// <summary>
        /// Inverts the Dependencies of every definition into _index. A definition with several
        /// dependencies is added under each of them; one with none is not indexed and is therefore
        /// applied only by Initialize.
        /// </summary>
        private void BuildIndex()
        {
            foreach (var definition in _definitions.Values)
            {
                foreach (var target in definition.Dependencies)
                {
                    // The first definition seen for this source creates its list; later ones
                    // append to it.
                    if (!_index.TryGetValue(target, out var relatedObjects))
                    {
                        relatedObjects = new List<RangeDefinition>();
                        _index.Add(target, relatedObjects);
                    }

                    relatedObjects.Add(definition);
                }
            }
        }

        /// <summary>
        /// Evaluates the stored calculations and hands the results to the target's double wrapper.
        /// If the service interface returns no wrapper for the target, nothing is evaluated or set.
        /// Exceptions from a calculation or a wrapper pass on to the caller.
        /// </summary>
        private void ApplyDefinition(RangeDefinition definition)
        {
            var dataWrapper = _serviceInterface.GetDoubleWrapper(definition.TargetId);

            if (dataWrapper != null)
            {
                // Minimum and maximum are handled independently, so a definition may set either
                // bound, both or neither.
                if (definition.MinimumCalculation != null)
                {
                    dataWrapper.SetFrontendMinimum(definition.MinimumCalculation());
                }

                if (definition.MaximumCalculation != null)
                {
                    dataWrapper.SetFrontendMaximum(definition.MaximumCalculation());
                }
            }
        }

        /// <summary>
        /// Runs on every ComObjectChanged event, but only changes to objects present in _index do
        /// anything; each dependent definition is recomputed with the new controller state.
        /// Example: a change to CompareDigitalOutputPulsesPerUnit reapplies the four trigger point
        /// ranges, while a change to AlarmRecordingSize finds no entry and returns.
        /// </summary>
        private void ObjectChanged(IControllerCore sender, ComObjectValue comObject)
        {
            if (_index.TryGetValue(comObject.ID, out var definitions))
            {
                foreach (var definition in definitions)
                {
                    // If applying this target raises another change event on the same call stack
                    // that leads back to it, the nested call skips the target instead of
                    // recursing.
                    if (!_refreshingObjects.Contains(definition.TargetId))
                    {
                        try
                        {
                            _refreshingObjects.Add(definition.TargetId);
                            ApplyDefinition(definition);
                        }
                        finally
                        {
                            // Removal runs in finally so that a target whose application throws is
                            // not left marked and then skipped on every later change.
                            _refreshingObjects.Remove(definition.TargetId);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates and stores the definition for one target and returns it so the caller can chain
        /// bound and dependency calls onto it. Registering the same target twice throws
        /// ArgumentException from Dictionary.Add.
        /// </summary>
        private RangeDefinition AddRangeDefinition(ComObjectType targetId)
        {
            var definition = new RangeDefinition
            {
                TargetId = targetId
            };

            _definitions.Add(targetId, definition);

            return definition;
        }

        /// <summary>
        /// Reads the controller's current value of an object as a double; every computed bound gets
        /// its inputs through this.
        /// </summary>
        private double GetValue(ComObjectType objectId) => _objectService.GetComObjectValue<double>(objectId);
        
    }
}
