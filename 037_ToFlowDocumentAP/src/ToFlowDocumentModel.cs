//System
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

//WPF
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.IO;

using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;

namespace ToFlowDocumentAP
{
    /// <summary>
    /// Holds the page-break choice for a flow element and converts it between a string bound to a
    /// WPF view and a bool record. The design details keep two view models: the working one the
    /// view edits, and a kept copy. SaveChanges copies the working selection into the kept copy,
    /// and DiscardChanges copies it back. Reading Data rewrites the bool from the working
    /// selection, while assigning Data sets both copies. The View getter defaults an empty
    /// selection to the first option, "false", and builds the view only once.
    /// </summary>
    public class ToFlowDocumentModel
    {
        public class ToFlowDocumentViewModel
        {
            private string _selectedBreakPageOption;
            /// <summary>
            /// Resolved relative to the folder of the executing assembly, under a Resources
            /// subfolder.
            /// </summary>
            public string LogoPath => Path.Combine(
                        Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
                        "Resources", "OBDAVIA LOGO White.png");

            public List<string> BreakPageOptions { get; set; }
            public string SelectedBreakPageOption { get => _selectedBreakPageOption; set => _selectedBreakPageOption = value; }

            public ToFlowDocumentViewModel()
            {
                // Order matters: the first entry, "false", is the default that View picks when
                // nothing is selected.
                BreakPageOptions = new List<string>() { "false", "true" };
            }
        }

        public class ToFlowDocumentDetails
        {
            public bool bBreakPageOption;

            public ToFlowDocumentDetails() {}
        }

        public class ToFlowDocumentDesignDetails : IDesignTimeDetails
        {
            private ToFlowView m_view { get; set; } = null;
            public UserControl View
            {
                get
                {
                    // Covers both null and empty, for example a new instance whose Data was never
                    // assigned.
                    if (string.IsNullOrEmpty(ToFlowDocumentVM.SelectedBreakPageOption))
                    {
                        ToFlowDocumentVM.SelectedBreakPageOption = ToFlowDocumentVM.BreakPageOptions.First();
                    }

                    if (m_view == null)
                    {
                        m_view = new ToFlowView { DataContext = ToFlowDocumentVM };
                    }

                    return m_view;
                }
            }

            internal ToFlowDocumentViewModel ToFlowDocumentVM = new ToFlowDocumentViewModel();

            /// <summary>
            /// Snapshot of the last saved or loaded selection; DiscardChanges restores the working
            /// view model from it.
            /// </summary>
            internal ToFlowDocumentViewModel ToFlowDocumentKeep = new ToFlowDocumentViewModel();

            private ToFlowDocumentDetails m_data = new ToFlowDocumentDetails();
            public object Data
            {
                get
                {
                    if (m_data != null)
                    {
                        // Only the exact string "true" gives true; any other selection, including
                        // null, gives false.
                        m_data.bBreakPageOption = ToFlowDocumentVM.SelectedBreakPageOption == "true"? true : false;
                    }
                    return m_data;
                }
                set
                {
                    // A null value leaves both selections unchanged; a value of any other type
                    // fails the cast with InvalidCastException.
                    if (value != null)
                    {
                        ToFlowDocumentVM.SelectedBreakPageOption = ((ToFlowDocumentDetails)value).bBreakPageOption? "true" : "false";

                        // Setting the kept copy as well makes the loaded value the baseline that
                        // DiscardChanges returns to.
                        ToFlowDocumentKeep.SelectedBreakPageOption = ((ToFlowDocumentDetails)value).bBreakPageOption ? "true" : "false";
                        
                    }
                }
            }

            public Type DataType => typeof(ToFlowDocumentDetails);

            public Type[] IncomingType { get; set; }

            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

            public bool IsContentValid => true;

            public void DiscardChanges()
            {
                ToFlowDocumentVM.SelectedBreakPageOption = ToFlowDocumentKeep.SelectedBreakPageOption;
            }

            public void SaveChanges()
            {
                ToFlowDocumentKeep.SelectedBreakPageOption = ToFlowDocumentVM.SelectedBreakPageOption;
            }
        }
    }
}
