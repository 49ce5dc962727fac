// Stands in for EWSoftware PDI's DayInstance: one BYDAY entry; Instance is 0 when no ordinal is given.
using System;

namespace EWSoftware.PDI
{
    public class DayInstance
    {
        public DayInstance(int instance, DayOfWeek day) { Instance = instance; DayOfWeek = day; }
        public int Instance { get; set; }
        public DayOfWeek DayOfWeek { get; set; }
    }
}
