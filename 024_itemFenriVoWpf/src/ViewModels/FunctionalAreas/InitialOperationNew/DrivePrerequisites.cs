/*
 * Works out which drive prerequisite is still missing from live model values, exposes it as
 * CurrentCheck and sets IsValidated once every check passes. Six model items share one change
 * handler that reruns the checks. Product data changes update the IsC3 and IsBLSeries series
 * flags. The checks run in a fixed order, and the first one that fails becomes the current state.
 */
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Windows.Input;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class DrivePrerequisites : ViewModel<Models.InitialOperationNew.DrivePrerequisites>
    {
        /// <summary>
        /// The members follow the order of checks in RefreshCheckState; Ok means every check
        /// passed.
        /// </summary>
        public enum CheckState
        {
            IntermediateCircuitVoltage,
            SafetyCircuit,
            PowerStageEnabling,
            ControllerEnabling,
            Ok
        }

        IServiceInterface _service;

        private CheckState _currentCheck;
        public CheckState CurrentCheck
        {
            get
            {
                return _currentCheck;
            }
            private set
            {
                // The left operand is read before the assignment, so this compares the old value
                // with the new one and raises PropertyChanged only on a real change. The setters
                // below use the same pattern.
                if (_currentCheck != (_currentCheck = value))
                {
                    OnPropertyChanged(() => CurrentCheck);
                }
            }
        }

        private bool _isValidated;
        public bool IsValidated
        {
            get
            {
                return _isValidated;
            }
            private set
            {
                if (_isValidated != (_isValidated = value))
                {
                    OnPropertyChanged(() => IsValidated);
                }
            }
        }

        private bool _isC3;
        public bool IsC3
        {
            get
            {
                return _isC3;
            }
            private set
            {
                if (_isC3 != (_isC3 = value))
                {
                    OnPropertyChanged(() => IsC3);
                }
            }
        }

        private bool _isBLSeries;
        public bool IsBLSeries
        {
            get
            {
                return _isBLSeries;
            }
            private set
            {
                if (_isBLSeries != (_isBLSeries = value))
                {
                    OnPropertyChanged(() => IsBLSeries);
                }
            }
        }

        public DrivePrerequisites(IServiceInterface service) : base(service.GetDrivePrerequisites())
        {
            _service = service;
            // There is no initial RefreshCheckState call. CurrentCheck therefore starts at
            // IntermediateCircuitVoltage, the enum default, until the first matching change event
            // arrives.
            Model.StatusWord.PropertyChanged += CheckPropertyChanged;
            Model.ControllerLockStatus.PropertyChanged += CheckPropertyChanged;
            Model.DigitalInputs.PropertyChanged += CheckPropertyChanged;
            Model.FsmType.PropertyChanged += CheckPropertyChanged;
            Model.FsmStatus.PropertyChanged += CheckPropertyChanged;
            Model.FsmInputs.PropertyChanged += CheckPropertyChanged;
            Model.ProductData.PropertyChanged += RefreshControllerType;
        }

        // this is our state machine
        private void RefreshCheckState()
        {
            // Checks run from first to last and stop at the first failure. Example: lock bit 16
            // clear, FsmType not 18448, and a controller requiring Din4 with input 5 off gives
            // PowerStageEnabling, with IsValidated false.
            if (Model.ControllerLockStatus.Values[16]) // Bit 16
            {
                CurrentCheck = CheckState.IntermediateCircuitVoltage;
            }
            else if (!Model.FsmStatus.Values[15] && 
                !(Model.FsmInputs.Values[3] && Model.FsmInputs.Values[4])
                && Model.FsmType.Value == 18448) // Bits 0xXXX15, 0xXXX4 & 0xXXX3
            {
                // Reached only when FSM status bit 15 is clear, FSM inputs 3 and 4 are not both
                // set, and the FSM type equals 18448; any other FSM type skips this check
                // entirely.
                CurrentCheck = CheckState.SafetyCircuit;
            } 
            else if (Model.ProductData.Controller != null && !Model.DigitalInputs.Values[5] && Model.ProductData.Controller.RequiresDin4)
            {
                // A null controller skips both input checks, so if the earlier checks pass the
                // state becomes Ok.
                CurrentCheck = CheckState.PowerStageEnabling;
            }
            else if (Model.ProductData.Controller != null && !Model.DigitalInputs.Values[6] && Model.ProductData.Controller.RequiresDin5) // Bit 6
            {
                CurrentCheck = CheckState.ControllerEnabling;
            }
            else
            {
                CurrentCheck = CheckState.Ok;
            }

            // This is the only place IsValidated is set, so it is true exactly when CurrentCheck
            // is Ok.
            IsValidated = CurrentCheck == CheckState.Ok;
        }

        private void CheckPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only events that match Model.DigitalInputs.Values lead to a refresh; all other
            // events reaching this handler are ignored.
            if (e.PropertyEquals(() => Model.DigitalInputs.Values))
            {
                RefreshCheckState();
                // Lets commands whose can-execute depends on the new check state be queried again.
                CommandManager.InvalidateRequerySuggested();
            }
        }

        private void RefreshControllerType(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyEquals(() => Model.ProductData.Controller))
            {
                // With a null controller the null-conditional yields null, so both IsC3 and
                // IsBLSeries become false.
                IsC3 = Model.ProductData.Controller?.Series == "C3";
                IsBLSeries = Model.ProductData.Controller?.Series == "BL";
            }
        }


    }
}
