// Stands in for DDay.iCal's Duration value.
using System;

namespace DDay.iCal.DataTypes
{
    public class Duration
    {
        public Duration(TimeSpan value) { Value = value; }
        public TimeSpan Value { get; set; }
    }
}
