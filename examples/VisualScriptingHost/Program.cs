// Host example: does the visual-scripting host's part for the 039 report chain on stand-in patient data.
// Each step: create the element with its host constructor, read DesignTimeDetails, restore the saved Data
// (XML, as a script file keeps it), pick the [ActionPackExecuteMethod] overload by the incoming types and
// invoke it on an STA thread, then hand the result to the next step.
// Usage: mono VisualScriptingHost.exe [output folder]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Xml.Serialization;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace VisualScriptingHost
{
    internal class Host : ScriptBase
    {
        public override System.Windows.Controls.ContentControl GetViewForElement(int viewIdentifier, string viewHeader)
        {
            return new System.Windows.Controls.ContentControl();
        }
    }

    internal static class Program
    {
        private const string Pack = "CYNOTEC.TPS.VisualScripting.ReportActionPack";

        /// <summary>
        /// Runs the steps in a fixed order: metrics, beam table, metrics file and DVHs, then three
        /// ToReport calls that each pass the report on, and EndReport last. Run returns null on
        /// failure and skips any step that has a null input, so a failed step removes only the
        /// steps that depend on it. Main still returns 0.
        /// </summary>
        private static int Main(string[] args)
        {
            // With no argument the folder is "report" under the current directory. Its full path
            // goes into fileXml and ReportData, and CreateDirectory does nothing if the folder
            // already exists.
            var folder = Path.GetFullPath(args.Length > 0 ? args[0] : "report");
            Directory.CreateDirectory(folder);
            // The pack is loaded by assembly name, and a failure here is not caught.
            var pack = Assembly.Load(Pack);
            var context = StandInData.Context();
            var plan = context.PlanSetup;
            var host = CreateHost(context);

            // Run deserializes this into the element's DataType, and the comparison signs are
            // escaped (&gt;= reads as >=). The rectum row names Rectum, while the plan's structure
            // is Rectum_1; the host's StructureNameDictionary lists Rectum_1 under the key Rectum.
            var metricsXml = "<DetailsData><DvhMetricLimits>" +
                "<Metric><StructureId>PTV</StructureId><DvhObjective>D95%[Gy]</DvhObjective><Goal>&gt;=57</Goal><Must>&gt;=55</Must><Priority>1</Priority></Metric>" +
                "<Metric><StructureId>Rectum</StructureId><DvhObjective>V50Gy[%]</DvhObjective><Goal>&lt;=50</Goal><Must></Must><Priority>2</Priority></Metric>" +
                "<Metric><StructureId>Bladder</StructureId><DvhObjective>Mean[Gy]</DvhObjective><Goal>&lt;=45</Goal><Must></Must><Priority>2</Priority></Metric>" +
                "</DvhMetricLimits></DetailsData>";
            // A property path rooted at Beam, named by its assembly-qualified name. {0} takes one
            // string element per step, so the Gantry row walks ControlPoints, First(),
            // GantryAngle.
            var beamPath = "<PropertyPath><RootTypeName>" + typeof(Beam).AssemblyQualifiedName + "</RootTypeName><Properties>{0}</Properties></PropertyPath>";
            var tableXml = "<DetailsData><Rows>" +
                "<PropertyPathWithDisplayName><DisplayName>Field</DisplayName>" + string.Format(beamPath, "<string>Id</string>") + "</PropertyPathWithDisplayName>" +
                "<PropertyPathWithDisplayName><DisplayName>Gantry</DisplayName>" + string.Format(beamPath, "<string>ControlPoints</string><string>First()</string><string>GantryAngle</string>") + "</PropertyPathWithDisplayName>" +
                "<PropertyPathWithDisplayName><DisplayName>SSD</DisplayName>" + string.Format(beamPath, "<string>SSD</string>") + "</PropertyPathWithDisplayName>" +
                "</Rows><CaptionMode>Custom</CaptionMode><CaptionCustomText>Fields</CaptionCustomText></DetailsData>";
            // The folder goes in as raw text, so it must hold no XML special character such as &
            // or <; otherwise deserializing fails and ToFile is reported as not run.
            var fileXml = "<DetailsData><FolderPath>" + folder + "</FolderPath><FileNamePrefix>metrics_</FileNamePrefix></DetailsData>";

            // What BeginReport gives after its folder dialog.
            var report = Activator.CreateInstance(pack.GetType(Pack + ".ReportData"), Activator.CreateInstance(pack.GetType(Pack + ".ReportDocument")), context.Patient, Enum.Parse(pack.GetType(Pack + ".ReportData+ReportRendering"), "Pdf"), folder);
            pack.GetType(Pack + ".ReportDocument").GetProperty("Title").SetValue(report.GetType().GetProperty("ReportDocument").GetValue(report), "Report");

            // Each result is a later step's input, and a null result makes each step that takes it
            // print "not run".
            var metrics = Run(pack, "CalculateDvhMetrics", host, metricsXml, plan);
            var fields = Run(pack, "ToTable", host, tableXml, plan.Beams);
            Run(pack, "ToFile", host, fileXml, metrics);
            // No saved data, so Data is left as it was after construction.
            var dvhs = Run(pack, "CalculateDvh", host, null, plan);
            // ?? keeps the previous report when ToReport gives null, whether it failed or has no
            // return value (Invoke then returns null). This way the next ToReport call still gets
            // a report.
            report = Run(pack, "ToReport", host, null, report, metrics) ?? report;
            report = Run(pack, "ToReport", host, null, report, fields) ?? report;
            report = Run(pack, "ToReport", host, null, report, dvhs) ?? report;
            Run(pack, "EndReport", host, null, report);

            // Nothing clears the folder, so files from earlier runs are listed too.
            foreach (var file in Directory.GetFiles(folder))
            {
                Console.WriteLine("written: " + file);
            }
            return 0;
        }

        /// <summary>
        /// The host implements IVisualScriptElementRuntimeHost, whose members name WPF types; where
        /// WPF is missing (Mono) the type cannot load, and the steps get no host.
        /// </summary>
        private static IVisualScriptElementRuntimeHost CreateHost(ScriptContext context)
        {
            // The TypeLoadException is raised while NewHost, whose body names Host, is compiled,
            // which happens at this call inside the try.
            try
            {
                return NewHost(context);
            }
            catch (TypeLoadException e)
            {
                Console.WriteLine("host: runs without a host object (" + e.Message + ")");
                return null;
            }
        }

        /// <summary>
        /// NoInlining keeps Host out of CreateHost's own code. If NewHost were inlined, the load
        /// would fail while CreateHost itself is compiled, before its try runs, and the catch could
        /// not take it.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static IVisualScriptElementRuntimeHost NewHost(ScriptContext context)
        {
            return new Host
            {
                Context = context,
                ScriptName = "Report example",
                StructureNameDictionary = new List<StructureNameDictionary<string, List<string>>>
                {
                    new StructureNameDictionary<string, List<string>> { Key = "Rectum", Value = new List<string> { "Rectum_1" } }
                }
            };
        }

        /// <summary>
        /// The params argument means Run(pack, "CalculateDvh", host, null, plan) has no saved data
        /// and one input. Any exception, from a missing type to a throwing element, is printed and
        /// turned into null.
        /// </summary>
        private static object Run(Assembly pack, string element, IVisualScriptElementRuntimeHost host, string dataXml, params object[] inputs)
        {
            if (inputs.Contains(null))
            {
                Console.WriteLine(element + ": not run (an earlier step gave no result)");
                return null;
            }
            try
            {
                var type = pack.GetType(Pack + "." + element);
                // The element needs a public constructor that takes the host, and host may be null
                // (see CreateHost). Without such a constructor GetConstructor gives null, and
                // Invoke throws NullReferenceException, which is caught below.
                var instance = (VisualScriptElement)type.GetConstructor(new[] { typeof(IVisualScriptElementRuntimeHost) }).Invoke(new object[] { host });
                var details = instance.DesignTimeDetails;
                if (details != null)
                {
                    // IncomingType gets the runtime types of the inputs in order, not their
                    // declared types.
                    details.IncomingType = inputs.Select(i => i.GetType()).ToArray();
                    details.EclipseDoseUnit = DoseValue.DoseUnit.Gy;
                    if (dataXml != null)
                    {
                        // The XML must match details.DataType. An unexpected root makes
                        // Deserialize throw InvalidOperationException, which is caught below.
                        details.Data = new XmlSerializer(details.DataType).Deserialize(new StringReader(dataXml));
                    }
                }
                // This takes the first public method marked [ActionPackExecuteMethod] that has as
                // many parameters as there are inputs, each parameter accepting its input (base
                // types and interfaces included). GetMethods has no fixed order, so if two
                // overloads accept the same inputs, either may run. If none does, First throws and
                // the step is reported as not run.
                var method = type.GetMethods().First(m => m.GetCustomAttributes(typeof(ActionPackExecuteMethodAttribute), true).Any() &&
                    m.GetParameters().Length == inputs.Length &&
                    m.GetParameters().Zip(inputs, (p, i) => p.ParameterType.IsInstanceOfType(i)).All(ok => ok));
                object result = null;
                Exception error = null;
                // The element runs on its own thread set to STA, as WPF objects require. The
                // lambda unwraps TargetInvocationException so the element's own exception reaches
                // the outer catch.
                var thread = new Thread(() =>
                {
                    try { result = method.Invoke(instance, inputs); }
                    catch (TargetInvocationException e) { error = e.InnerException; }
                });
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
                // Join waits for the thread to end, so result and error are read only after they
                // are written.
                thread.Join();
                if (error != null)
                {
                    // The outer catch prints the inner exception's type and message, e.g. "ToFile:
                    // not run here (IOException: ...)".
                    throw error;
                }
                Console.WriteLine(element + "." + method.Name + ": " + (result == null ? "done" : Describe(result)));
                return result;
            }
            catch (Exception e)
            {
                Console.WriteLine(element + ": not run here (" + e.GetType().Name + ": " + e.Message + ")");
                return null;
            }
        }

        /// <summary>
        /// A collection prints as its count and the name of its first generic argument, e.g. a List
        /// of three items gives "3 x" and the item type's name. An array or a string (which is
        /// IEnumerable) has no generic argument and gives just "n x ", where n is the element or
        /// character count.
        /// </summary>
        private static string Describe(object result)
        {
            var list = result as System.Collections.IEnumerable;
            return list == null ? result.GetType().Name : list.Cast<object>().Count() + " x " + result.GetType().GetGenericArguments().FirstOrDefault()?.Name;
        }
    }

    /// <summary>
    /// A made-up patient: one course, one plan with three structures, their cumulative DVHs and
    /// two fields.
    /// </summary>
    internal static class StandInData
    {
        /// <summary>
        /// The same Structure instances sit in the structure set and serve as the indexes of
        /// plan.CumulativeDvhs.
        /// </summary>
        public static ScriptContext Context()
        {
            var patient = new Patient { Id = "SP-0001", FirstName = "Sam", LastName = "Standin", DateOfBirth = new DateTime(1960, 5, 4) };
            var image = new Image { Id = "CT_1", UserOrigin = new VVector(0, -200, 0) };
            var ptv = new Structure { Id = "PTV", DicomType = "PTV", Volume = 120 };
            var rectum = new Structure { Id = "Rectum_1", DicomType = "ORGAN", Volume = 80 };
            var bladder = new Structure { Id = "Bladder", DicomType = "ORGAN", Volume = 150 };
            var plan = new PlanSetup
            {
                Id = "Prostate",
                Course = new Course { Id = "C1" },
                TotalDose = new DoseValue(60, DoseValue.DoseUnit.Gy),
                StructureSet = new StructureSet { Id = "SS_1", Image = image, Structures = new[] { ptv, rectum, bladder } }
            };
            // Traced through Dvh: min 54, mean 60 and max 63 Gy, 120 cm3, coverage 1.0, and the
            // curve (54 Gy, 100 %), (57, 98), (60, 60), (63, 0).
            plan.CumulativeDvhs[ptv] = Dvh(54, 60, 63, 120, 1.0, 54, 100, 57, 98, 60, 60, 63, 0);
            plan.CumulativeDvhs[rectum] = Dvh(2, 35, 61, 80, 0.99, 2, 100, 30, 70, 50, 35, 61, 0);
            plan.CumulativeDvhs[bladder] = Dvh(1, 28, 60, 150, 0.995, 1, 100, 20, 60, 40, 25, 60, 0);
            var unit = new ExternalBeamTreatmentUnit
            {
                Id = "LINAC1",
                MachineScaleDisplayName = "IEC61217",
                OperatingLimits = new TreatmentUnitOperatingLimits
                {
                    GantryAngle = new TreatmentUnitOperatingLimit { Precision = 1, UnitString = "deg" },
                    CollimatorAngle = new TreatmentUnitOperatingLimit { Precision = 1, UnitString = "deg" },
                    PatientSupportAngle = new TreatmentUnitOperatingLimit { Precision = 1, UnitString = "deg" },
                    MU = new TreatmentUnitOperatingLimit { Precision = 1, UnitString = "MU" }
                }
            };
            // AP is at gantry 0 with SSD 955, and PA is at gantry 180 with SSD 905; Field gives
            // each 150 MU.
            plan.Beams = new[] { Field(plan, unit, "AP", 0, 955), Field(plan, unit, "PA", 180, 905) };
            return new ScriptContext { Patient = patient, PlanSetup = plan, CurrentUser = new User { Id = "planner", Name = "Pat Planner" } };
        }

        private static Beam Field(PlanSetup plan, ExternalBeamTreatmentUnit unit, string id, double gantry, double ssd)
        {
            // The beam is made first so that its single control point can refer back to it through
            // Beam.
            var beam = new Beam { Id = id, Plan = plan, TreatmentUnit = unit, SSD = ssd, Meterset = new MetersetValue(150, DosimeterUnit.MU) };
            beam.ControlPoints = new[] { new ControlPoint { Beam = beam, GantryAngle = gantry, JawPositions = new VRect<double>(-50, -50, 50, 50) } };
            return beam;
        }

        /// <summary>
        /// min, mean, max in Gy, volume in cm3, coverage, then (dose, volume %) pairs.
        /// </summary>
        private static DVHData Dvh(double min, double mean, double max, double volume, double coverage, params double[] curve)
        {
            // The curve is read in pairs, giving curve.Length / 2 points, each a dose in Gy and a
            // volume in %; a trailing odd value is dropped. SamplingCoverage gets the same value
            // as Coverage.
            return new DVHData
            {
                MinDose = new DoseValue(min, DoseValue.DoseUnit.Gy),
                MeanDose = new DoseValue(mean, DoseValue.DoseUnit.Gy),
                MaxDose = new DoseValue(max, DoseValue.DoseUnit.Gy),
                Volume = volume,
                Coverage = coverage,
                SamplingCoverage = coverage,
                CurveData = Enumerable.Range(0, curve.Length / 2).Select(i => new DVHPoint(new DoseValue(curve[2 * i], DoseValue.DoseUnit.Gy), curve[2 * i + 1], "%")).ToArray()
            };
        }
    }
}
