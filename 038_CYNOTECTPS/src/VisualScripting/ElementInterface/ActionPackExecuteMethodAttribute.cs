/*
 * Empty marker attribute: it carries no data, only its presence on a target.
 */
using System;

namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public class ActionPackExecuteMethodAttribute : Attribute
    {
        public ActionPackExecuteMethodAttribute()
        {
        }
    }
}
