// Stands in for CYNOTEC.TPS.VisualScripting.ScriptBase, the visual-scripting host's running script: the runtime host handed to the elements, holding the report-table count of the run.
using System.Collections.Generic;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace CYNOTEC.TPS.VisualScripting
{
    public abstract class ScriptBase : IVisualScriptElementRuntimeHost
    {
        public int ReportTableCount { get; set; }

        public ScriptContext Context { get; set; }

        public List<StructureNameDictionary<string, List<string>>> StructureNameDictionary { get; set; }

        public string ScriptName { get; set; }

        public abstract ContentControl GetViewForElement(int viewIdentifier, string viewHeader);
    }
}
