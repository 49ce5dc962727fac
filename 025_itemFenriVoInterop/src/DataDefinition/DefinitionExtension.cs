/*
 * Fluent helpers that configure a RangeDefinition in place and return the same instance, so calls
 * chain, as in def.WithMinimum(a).WithMaximum(b).WithDependency(id).
 */
using System;
using item.ControllerCore;

namespace item.FenriVo.Interop.DataDefinition
{
    public static class DefinitionExtension
    {
        public static RangeDefinition WithMinimum(this RangeDefinition target, Func<double> calculation)
        {
            // The delegate is only stored here and is not invoked, so the limit is computed each
            // time the definition later calls it.
            target.MinimumCalculation = calculation;
            return target;
        }

        public static RangeDefinition WithMaximum(this RangeDefinition target, Func<double> calculation)
        {
            target.MaximumCalculation = calculation;
            return target;
        }

        public static RangeDefinition WithDependency(this RangeDefinition target, ComObjectType dependency)
        {
            target.Dependencies.Add(dependency);
            return target;
        }
    }
}
