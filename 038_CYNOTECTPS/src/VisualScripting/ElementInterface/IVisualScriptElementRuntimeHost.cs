/*
 * Services a host gives elements at run time: a WPF content control per view id and header, plus a
 * settable script context, script name and structure-name entries.
 */
using System.Collections.Generic;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ElementInterface
{
    public interface IVisualScriptElementRuntimeHost
    {
        ContentControl GetViewForElement(int viewIdentifier, string viewHeader);

        ScriptContext Context { get; set; }

        List<StructureNameDictionary<string, List<string>>> StructureNameDictionary { get; set; }

        string ScriptName { get; set; }
    }
}
