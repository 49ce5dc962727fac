/*
 * Groups the catalogue products of one drive with its modules and total feed constant. Every
 * setter passes its field to DataObject's SetValue together with the property's name, so each part
 * is reported under its own name. No setter checks the value or derives one property from another,
 * so the parts can be set in any order.
 */
using System.Collections.Generic;
using item.FenriVo.Models.InitialOperation;

namespace item.FenriVo.Models.DataObjects
{
    /// <summary>
    /// The products (controller, motor, linear unit, gearbox, limit switch) the drive is made of.
    /// </summary>
    public class ProductData : DataObject
    {
        private ControllerData _controller;
        private MotorData _motor;
        private LinearUnit _linearUnit;
        private GearBoxData _gearBox;
        private LimitSwitchData _limitSwitch;
        /// <summary>
        /// Starts empty, so Modules is a list and not null until someone assigns null. Adding to
        /// the list goes through no setter, so only assigning a whole new list is reported.
        /// </summary>
        private IList<ModuleData> _modules = new List<ModuleData>();
        /// <summary>
        /// Stored as it is set; nothing here works it out from the motor, gearbox or linear unit.
        /// </summary>
        private double _totalFeedConstant;

        public ControllerData Controller
        {
            get { return _controller; }
            set { SetValue(ref _controller, value, nameof(Controller)); }
        }

        public MotorData Motor
        {
            get { return _motor; }
            set { SetValue(ref _motor, value, nameof(Motor)); }
        }

        public LinearUnit LinearUnit
        {
            get { return _linearUnit; }
            set { SetValue(ref _linearUnit, value, nameof(LinearUnit)); }
        }

        public GearBoxData GearBox
        {
            get { return _gearBox; }
            set { SetValue(ref _gearBox, value, nameof(GearBox)); }
        }

        public LimitSwitchData LimitSwitch
        {
            get { return _limitSwitch; }
            set { SetValue(ref _limitSwitch, value, nameof(LimitSwitch)); }
        }

        public IList<ModuleData> Modules
        {
            get { return _modules; }
            set { SetValue(ref _modules, value, nameof(Modules)); }
        }

        /// <summary>
        /// Feed of the whole drive train in mm per motor revolution.
        /// </summary>
        public double TotalFeedConstant
        {
            get { return _totalFeedConstant; }
            set { SetValue(ref _totalFeedConstant, value, nameof(TotalFeedConstant)); }
        }
    }
}
