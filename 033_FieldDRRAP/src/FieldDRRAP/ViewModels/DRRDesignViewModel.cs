/*
 * Keeps the DRR element's design-time settings: whether only setup fields are reported, whether
 * the target outline is drawn, and whether defaults have been applied. The designer edits a live
 * DRRViewModel bound to DRRDesignView, while a second copy holds the last saved values so edits
 * can be rolled back. Data copies the live flags into a DRRDesignData snapshot, which Execute
 * reads. Setting Data loads a stored snapshot into both copies, or applies defaults when the
 * snapshot is missing or never had its defaults run.
 */
using System;
using CYNOTEC.TPS.Common.Model.Types;
using System.Reflection;
using FieldDRRAP.Views;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.Windows.Controls;
using System.IO;

namespace FieldDRRAP.ViewModels
{
    public class DRRDesignViewModel
    {
        public class DRRViewModel
        {
            /// <summary>
            /// Recomputed on every read from the running assembly's directory, a Resources
            /// subfolder and a fixed file name.
            /// </summary>
            public string LogoPath { get => Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "Resources", "OBDAVIA LOGO White.png"); }


            public bool bSetupOnly { get; set; }

            public bool bTarget { get; set; }

            public bool bDefaultsRun { get; set; }

            public DRRViewModel()
            {
            }
            #region Method
            /// <summary>
            /// Turns the target outline on and marks defaults as applied; bSetupOnly is left
            /// untouched, so a fresh model ends with it false.
            /// </summary>
            public void SetDefaults()
            {
                bTarget = true;
                this.bDefaultsRun = true;
            }
            #endregion
        }

        public class DRRDesignData
        {
            #region Props
            public bool bSetupOnly { get; set; }
            public bool bTarget { get; set; }

            public bool bDefaultsRun { get; set; }
            #endregion
            public DRRDesignData()
            {
            }
        }

        public class DRRDesignTimeDetails : IDesignTimeDetails
        {
            public DRRViewModel DRRVM = new DRRViewModel();
            /// <summary>
            /// Rollback point: SaveChanges copies DRRVM into it and DiscardChanges copies it back,
            /// so the two differ only while an edit is pending.
            /// </summary>
            public DRRViewModel DRRVM_Keep = new DRRViewModel();

            private DRRDesignData m_data;
            private DRRDesignView m_view;

            public UserControl View
            {
                get
                {
                    // Applying defaults on first display means a new element opens with the target
                    // outline on and counts as valid through IsContentValid.
                    if (!DRRVM.bDefaultsRun)
                    {
                        DRRVM.SetDefaults();
                    }
                    if (m_view == null)
                    {
                        m_view = new DRRDesignView() { DataContext = DRRVM }; ;
                    }
                    return m_view;
                }
            }
            public object Data
            {
                get
                {
                    // One DRRDesignData instance is reused, and every read overwrites its flags
                    // from DRRVM, so an object handed out earlier changes on the next read.
                    if (m_data == null)
                    {
                        m_data = new DRRDesignData();
                    }
                    m_data.bTarget = DRRVM.bTarget;
                    m_data.bSetupOnly = DRRVM.bSetupOnly;
                    m_data.bDefaultsRun = DRRVM.bDefaultsRun;

                    return m_data;
                }

                set
                {
                    var tmpData = value as DRRDesignData;
                    if (tmpData == null)//We get to this point whena pack is dragged ontothe workspace, because it is an old version of the ap, and so the datacontainer is null. 
                    {
                        DRRVM.SetDefaults();
                        DRRVM_Keep.SetDefaults();
                    }
                    else
                    {
                        // Overwrite all props with the old data
                        if (!tmpData.bDefaultsRun)
                        {
                            // A snapshot whose defaults never ran is treated like missing data:
                            // its flags are ignored and both copies get defaults.
                            DRRVM.SetDefaults();
                            DRRVM_Keep.SetDefaults();
                        }
                        else
                        {
                            // Both copies take the stored flags, so the loaded state is also what
                            // DiscardChanges returns to.
                            DRRVM.bDefaultsRun = tmpData.bDefaultsRun;
                            DRRVM.bTarget = tmpData.bTarget;
                            DRRVM.bSetupOnly = tmpData.bSetupOnly;
                            DRRVM_Keep.bSetupOnly = tmpData.bSetupOnly;
                            DRRVM_Keep.bTarget = tmpData.bTarget;
                            DRRVM_Keep.bDefaultsRun = tmpData.bDefaultsRun;
                        }
                    }
                }
            }

            public Type DataType
            {
                get { return typeof(DRRDesignData); }
            }

            public Type[] IncomingType { get; set; }

            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

            public bool IsContentValid
            {
                get { return DRRVM.bDefaultsRun; }
            }

            public void DiscardChanges()
            {
                DRRVM.bTarget = DRRVM_Keep.bTarget;
                DRRVM.bSetupOnly = DRRVM_Keep.bSetupOnly;
                DRRVM.bDefaultsRun = DRRVM_Keep.bDefaultsRun;
            }

            /// <summary>
            /// Makes the live flags the new rollback point; Data reads DRRVM rather than this copy.
            /// </summary>
            public void SaveChanges()
            {
                DRRVM_Keep.bTarget = DRRVM.bTarget;
                DRRVM_Keep.bSetupOnly = DRRVM.bSetupOnly;
                DRRVM_Keep.bDefaultsRun = DRRVM.bDefaultsRun;
            }
        }
    }


}
