/*
 * Holds one target's bound calculations, either of which may be null, and the set of objects those
 * calculations read.
 */
using System;
using System.Collections.Generic;

namespace item.FenriVo.Interop.DataDefinition
{
    public class RangeDefinition
    {
        public item.ControllerCore.ComObjectType TargetId { get; set; }

        public Func<double> MinimumCalculation { get; set; }

        public Func<double> MaximumCalculation { get; set; }

        public ISet<item.ControllerCore.ComObjectType> Dependencies { get; } = new HashSet<item.ControllerCore.ComObjectType>();
    }
}
