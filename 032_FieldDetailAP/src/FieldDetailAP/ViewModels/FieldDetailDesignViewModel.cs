/*
 * Holds the report options for the field detail element in three forms: FieldDetailViewModel is
 * the flag set bound to the options view, FieldDetailDesign is the seven-flag record passed out
 * through Data, and FieldDetailDesignTimeDetails ties them together. That class keeps two
 * view-model copies, one edited by the view and one snapshot that SaveChanges writes and
 * DiscardChanges restores from. Loading a design through Data fills both copies, while reading
 * Data copies the edited flags into one reused design object. A missing or all-false flag set is
 * treated as unset and replaced by defaults.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using FieldDetailAP.Views;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace FieldDetailAP.ViewModels
{
    public class FieldDetailDesignViewModel
    {
        public FieldDetailDesignViewModel()
        {

        }

        /// <summary>
        /// The four BEV flags exist only here, not in FieldDetailDesign, so they move between
        /// copies only through SaveChanges and DiscardChanges; neither of those copies
        /// instantiated.
        /// </summary>
        public class FieldDetailViewModel
        {
            private bool _bFieldProperties;
            private bool _bFieldGeometries;
            private bool _bCalculationLogs;
            private bool _bDRR;
            private bool _bPlanTargetDRR;
            private bool _bSetupOnlyDRR;
            private bool _bFluence;
            private bool _bBEV;
            private bool _bPlanTargetBEV;
            private bool _bTxOnlyBEV;
            /// <summary>
            /// Rebuilt on every read from the folder of the executing assembly, pointing at a logo
            /// image in its Resources subfolder.
            /// </summary>
            public string LogoPath
            {
                get { return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Resources", "OBDAVIA LOGO White.png"); }
            }
            public bool bFieldProperties
            {
                get
                {
                    return _bFieldProperties;
                }
                set
                {
                    _bFieldProperties = value;
                }
            }
            public bool bFieldGeometries
            {
                get
                {
                    return _bFieldGeometries;
                }
                set
                {
                    _bFieldGeometries = value;
                }
            }
            public bool bCalculationLogs
            {
                get
                {
                    return _bCalculationLogs;
                }
                set
                {
                    _bCalculationLogs = value;
                }
            }
            public bool bDRR
            {
                get
                {
                    return _bDRR;
                }
                set
                {
                    _bDRR = value;
                }
            }
            public bool bPlanTargetDRR
            {
                get
                {
                    return _bPlanTargetDRR;
                }
                set
                {
                    _bPlanTargetDRR = value;
                }
            }
            public bool bSetupOnlyDRR
            {
                get
                {
                    return _bSetupOnlyDRR;
                }
                set
                {
                    _bSetupOnlyDRR = value;
                }
            }
            public bool bFluence
            {
                get
                {
                    return _bFluence;
                }
                set
                {
                    _bFluence = value;
                }
            }
            public bool bBEV
            {
                get
                {
                    return _bBEV;
                }
                set
                {
                    _bBEV = value;
                }
            }
            public bool bPlanTargetBEV
            {
                get
                {
                    return _bPlanTargetBEV;
                }
                set
                {
                    _bPlanTargetBEV = value;
                }
            }
            public bool bTxOnlyBEV
            {
                get
                {
                    return _bTxOnlyBEV;
                }
                set
                {
                    _bTxOnlyBEV = value;
                }
            }
            public bool bStaticOnlyBEV { get; set; }
            public bool instantiated { get; set; }

            public FieldDetailViewModel() { }
            /// <summary>
            /// Sets eight flags to true but leaves bSetupOnlyDRR, bFluence, bBEV and instantiated
            /// unchanged, so a defaulted set has calculation logs on and IsContentValid true.
            /// </summary>
            public void SetDefaults()
            {
                bFieldProperties = true;
                bFieldGeometries = true;
                bCalculationLogs = true;
                bDRR = true;
                bPlanTargetDRR = true;
                bPlanTargetBEV = true;
                bTxOnlyBEV = true;
                bStaticOnlyBEV = true;
            }
        }

        /// <summary>
        /// The seven flags handed out by Data; it carries no BEV flags.
        /// </summary>
        public class FieldDetailDesign
        {
            public bool bFieldProperties { get; set; }
            public bool bFieldGeometries { get; set; }
            public bool bCalculationLogs { get; set; }
            public bool bDRR { get; set; }
            public bool bPlanTargetDRR { get; set; }
            public bool bSetupOnlyDRR { get; set; }
            public bool bFluence { get; set; }

            public FieldDetailDesign() { }
        }

        public class FieldDetailDesignTimeDetails : IDesignTimeDetails
        {
            private FieldDetailDesign m_data { get; set; }
            private UserControl m_view { get; set; }
            /// <summary>
            /// FieldDetailVM is the working copy bound to the view; FieldDetailKeep is the last
            /// saved snapshot.
            /// </summary>
            public FieldDetailViewModel FieldDetailVM = new FieldDetailViewModel();
            public FieldDetailViewModel FieldDetailKeep = new FieldDetailViewModel();

            public UserControl View
            {
                get
                {
                    // An all-false working copy is taken as never configured and gets defaults
                    // before the view shows it; only FieldDetailVM changes here, not
                    // FieldDetailKeep.
                    if (CheckAllProperties(FieldDetailVM)) { FieldDetailVM.SetDefaults(); }

                    // The view is built once and reused, bound to the same working copy on every
                    // later read.
                    if (m_view == null)
                    {
                        m_view = new FieldDetailDesignView { DataContext = FieldDetailVM };
                    }

                    return m_view;
                }
            }

            /// <summary>
            /// Reflects over every public property of the object's runtime type and returns true
            /// only when each bool one is false; non-bool properties such as LogoPath are skipped.
            /// For a view model, instantiated counts too, so a copy with only that flag set is not
            /// treated as empty. An object with no bool properties returns true.
            /// </summary>
            private bool CheckAllProperties(Object VM)
            {
                PropertyInfo[] propInfos = VM.GetType().GetProperties();
                foreach (var propInfo in propInfos)
                {
                    if (propInfo.PropertyType == typeof(bool)) 
                    {
                        bool value = (bool)propInfo.GetValue(VM);
                        if (value){ return false; }
                    }
                }

                return true;
            }

            public object Data
            {
                get
                {
                    // One design object is created once and reused, and every read overwrites its
                    // seven flags from the working copy, so a reference obtained earlier shows the
                    // latest values.
                    if (m_data == null)
                    {
                        m_data = new FieldDetailDesign();
                    }

                    m_data.bFieldProperties = FieldDetailVM.bFieldProperties;
                    m_data.bFieldGeometries = FieldDetailVM.bFieldGeometries;
                    m_data.bCalculationLogs = FieldDetailVM.bCalculationLogs;
                    m_data.bDRR = FieldDetailVM.bDRR;
                    m_data.bPlanTargetDRR = FieldDetailVM.bPlanTargetDRR;
                    m_data.bSetupOnlyDRR = FieldDetailVM.bSetupOnlyDRR;
                    m_data.bFluence = FieldDetailVM.bFluence;

                    return m_data;
                }
                set
                {
                    // A value of any other type becomes null here and is handled like a missing
                    // design.
                    FieldDetailDesign design = value as FieldDetailDesign;

                    // Null or all-false input resets both copies to defaults; otherwise the seven
                    // design flags go into both copies, and each copy's BEV flags keep their
                    // current values.
                    if (design == null || CheckAllProperties(design))
                    {
                        FieldDetailVM.SetDefaults();
                        FieldDetailKeep.SetDefaults();
                    }
                    else
                    {
                        FieldDetailVM.bFieldProperties = design.bFieldProperties;
                        FieldDetailVM.bFieldGeometries = design.bFieldGeometries;
                        FieldDetailVM.bCalculationLogs = design.bCalculationLogs;
                        FieldDetailVM.bDRR = design.bDRR;
                        FieldDetailVM.bPlanTargetDRR = design.bPlanTargetDRR;
                        FieldDetailVM.bSetupOnlyDRR = design.bSetupOnlyDRR;
                        FieldDetailVM.bFluence = design.bFluence;

                        FieldDetailKeep.bFieldProperties = design.bFieldProperties;
                        FieldDetailKeep.bFieldGeometries = design.bFieldGeometries;
                        FieldDetailKeep.bCalculationLogs = design.bCalculationLogs;
                        FieldDetailKeep.bDRR = design.bDRR;
                        FieldDetailKeep.bPlanTargetDRR = design.bPlanTargetDRR;
                        FieldDetailKeep.bSetupOnlyDRR = design.bSetupOnlyDRR;
                        FieldDetailKeep.bFluence = design.bFluence;
                    }
                }
            }

            /// <summary>
            /// Matches the type that Data returns and accepts.
            /// </summary>
            public Type DataType { get { return typeof(FieldDetailDesign); } }

            public Type[] IncomingType { get; set; }
            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

            /// <summary>
            /// True when calculation logs, BEV or fluence is on; with only field properties and
            /// geometries selected it is false.
            /// </summary>
            public bool IsContentValid
            {
                get
                {
                    return FieldDetailVM.bCalculationLogs || FieldDetailVM.bBEV || FieldDetailVM.bFluence;
                }
            }

            /// <summary>
            /// Restores all eleven option flags from the snapshot; instantiated is left as is.
            /// </summary>
            public void DiscardChanges()
            {
                FieldDetailVM.bFieldProperties = FieldDetailKeep.bFieldProperties;
                FieldDetailVM.bFieldGeometries = FieldDetailKeep.bFieldGeometries;
                FieldDetailVM.bCalculationLogs = FieldDetailKeep.bCalculationLogs;
                FieldDetailVM.bDRR = FieldDetailKeep.bDRR;
                FieldDetailVM.bPlanTargetDRR = FieldDetailKeep.bPlanTargetDRR;
                FieldDetailVM.bSetupOnlyDRR = FieldDetailKeep.bSetupOnlyDRR;
                FieldDetailVM.bFluence = FieldDetailKeep.bFluence;
                FieldDetailVM.bBEV = FieldDetailKeep.bBEV;
                FieldDetailVM.bPlanTargetBEV = FieldDetailKeep.bPlanTargetBEV;
                FieldDetailVM.bTxOnlyBEV = FieldDetailKeep.bTxOnlyBEV;
                FieldDetailVM.bStaticOnlyBEV = FieldDetailKeep.bStaticOnlyBEV;
            }

            /// <summary>
            /// Snapshots the same eleven flags from the working copy, so a later DiscardChanges
            /// returns to this point.
            /// </summary>
            public void SaveChanges()
            {
                FieldDetailKeep.bFieldProperties = FieldDetailVM.bFieldProperties;
                FieldDetailKeep.bFieldGeometries = FieldDetailVM.bFieldGeometries;
                FieldDetailKeep.bCalculationLogs = FieldDetailVM.bCalculationLogs;
                FieldDetailKeep.bDRR = FieldDetailVM.bDRR;
                FieldDetailKeep.bPlanTargetDRR = FieldDetailVM.bPlanTargetDRR;
                FieldDetailKeep.bSetupOnlyDRR = FieldDetailVM.bSetupOnlyDRR;
                FieldDetailKeep.bFluence = FieldDetailVM.bFluence;
                FieldDetailKeep.bBEV = FieldDetailVM.bBEV;
                FieldDetailKeep.bPlanTargetBEV = FieldDetailVM.bPlanTargetBEV;
                FieldDetailKeep.bTxOnlyBEV = FieldDetailVM.bTxOnlyBEV;
                FieldDetailKeep.bStaticOnlyBEV = FieldDetailVM.bStaticOnlyBEV;
            }
        }
    }
}
