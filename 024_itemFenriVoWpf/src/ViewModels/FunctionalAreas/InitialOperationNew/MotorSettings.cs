/*
 * Keeps the motor spot and the direction shown on a page in step with the motor configuration
 * model, and writes them back through the service. ModelPropertyChanged copies the model's
 * transmission position and inversion into SelectedMotorSpot and IsDirectionInverted. The
 * OnPropertyChanged override then corrects the direction when the user picks another spot, using
 * _isApplyingModelSpot to tell model changes from user changes. SaveConfiguration sends the axis
 * application type, the spot and the direction.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Threading.Tasks;
using item.ControllerCore;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.InitialOperationNew;
using item.FenriVo.Services;
using static item.FenriVo.Wpf.Controls.ILMUControl;
using JetBrains.Annotations;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.InitialOperationNew
{
    public class MotorSettings : ViewModel<MotorConfiguration>
    {
        #region Fields

        private MotorSpot _selectedMotorSpot;
        private bool _isDirectionInverted;
        /// <summary>
        /// The spot shown before the latest change. The XOR in OnPropertyChanged needs it to undo
        /// the old spot's inversion.
        /// </summary>
        private MotorSpot _previousMotorSpot;
        /// <summary>
        /// True only while ModelPropertyChanged assigns SelectedMotorSpot, so that change is not
        /// treated as a user choice.
        /// </summary>
        private bool _isApplyingModelSpot;
        private readonly IServiceInterface _service;

        #endregion

        #region Properties

        public MotorSpot SelectedMotorSpot
        {
            get => _selectedMotorSpot;
            set
            {
                if (_selectedMotorSpot != value)
                {
                    _selectedMotorSpot = value;
                    OnPropertyChanged(() => SelectedMotorSpot);
                }
            }
        }

        public bool IsDirectionInverted
        {
            get => _isDirectionInverted;
            set
            {
                if (_isDirectionInverted != value)
                {
                    _isDirectionInverted = value;
                    OnPropertyChanged(() => IsDirectionInverted);
                }
            }
        }

        #endregion

        #region Constructor

        public MotorSettings([NotNull] IServiceInterface service) : base(service.GetMotorConfiguration())
        {
            _service = service;

            // Both model values share one handler, which tells them apart by sender.
            Model.IsDirectionInverted.PropertyChanged += ModelPropertyChanged;
            Model.TransmissionPosition.PropertyChanged += ModelPropertyChanged;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Returns the service task without awaiting it, so the caller decides when to wait and
        /// sees any failure.
        /// </summary>
        public Task SaveConfiguration()
        {
            return _service.SetMotorConfiguration(Model.AxisApplicationType.Value, (int)SelectedMotorSpot, IsDirectionInverted);
        }

        #endregion

        #region Private methods

        private void ModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only changes of a Value property are applied.
            if (e.PropertyName != nameof(NumericalData<int>.Value))
            {
                return;
            }

            if (sender == Model.TransmissionPosition)
            {
                // The flag is reset in finally, so an exception from a listener cannot make later
                // user changes look like model changes.
                _isApplyingModelSpot = true;
                try
                {
                    SelectedMotorSpot = (MotorSpot)Model.TransmissionPosition.Value;
                }
                finally
                {
                    _isApplyingModelSpot = false;
                }
            }

            if (sender == Model.IsDirectionInverted)
            {
                // The inversion is copied as it is, without the spot correction used for user
                // changes.
                IsDirectionInverted = Model.IsDirectionInverted.Value;
            }
        }

        /// <summary>
        /// Each real change of the spot by the user XORs the direction with the service's inversion for
        /// the previous spot and for the new spot. Example: false ^ false ^ true = true. A spot sent by
        /// the model keeps the loaded direction as it is.
        /// </summary>
        protected override void OnPropertyChanged(PropertyName property)
        {
            base.OnPropertyChanged(property);

            if (property.Equals(() => SelectedMotorSpot))
            {
                if (!_isApplyingModelSpot)
                {
                    IsDirectionInverted = IsDirectionInverted
                        ^ _service.GetIsDirectionInverted(Model.AxisApplicationType.Value, (int)_previousMotorSpot)
                        ^ _service.GetIsDirectionInverted(Model.AxisApplicationType.Value, (int)SelectedMotorSpot);
                }

                // Updated for both user and model changes, so the next user change compares
                // against the spot actually shown.
                _previousMotorSpot = SelectedMotorSpot;
            }
        }

        #endregion
    }
}
