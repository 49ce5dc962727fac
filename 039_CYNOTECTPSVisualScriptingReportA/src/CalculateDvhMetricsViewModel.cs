/*
 * Backs an editable table of DVH metric rows shown at design time. The Data setter loads stored
 * DvhMetricsData into DataRow objects held by both DataRows (committed) and TempDataRows (bound to
 * the list view). The button handlers edit TempDataRows, and the Data getter turns TempDataRows
 * back into metrics. SaveChanges copies the working list into DataRows, and DiscardChanges refills
 * the working list from it. View builds the table control lazily, IsContentValid uses that control
 * to check each row, and each DataRow reports per-field errors through INotifyDataErrorInfo with
 * its own InputValidator.
 */
namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using ElementInterface;
    using CYNOTEC.TPS.Common.Model.Types;
    using CYNOTEC.TPS.VisualScripting.ReportActionPack.DvhMetrics;

    #region DvhMetricsViewModel

    #region DvhMetrics DesignTimeDetails

    public class CalculateDvhMetricsViewModel
    {
        public class CalculateDvhMetricsDesignTimeDetails : IDesignTimeDetails
        {
            private readonly DvhMetricsData m_data = new DvhMetricsData();
            /// <summary>
            /// Committed rows, replaced by SaveChanges and read by DiscardChanges; they are the
            /// same DataRow objects as in TempDataRows, not copies.
            /// </summary>
            internal List<DataRow> DataRows = new List<DataRow>();
            /// <summary>
            /// Working rows bound to the list view; every edit button acts on this observable
            /// collection, so the view follows adds, removes and moves.
            /// </summary>
            internal ObservableCollection<DataRow> TempDataRows = new ObservableCollection<DataRow>();
            /// <summary>
            /// Stays null until View is first read.
            /// </summary>
            private DvhMetricsTable m_table;


            /// <summary>
            /// Runs once, right after View creates the table: binds the list to TempDataRows and
            /// subscribes the four button handlers; a table assigned through the View setter gets
            /// none of this wiring.
            /// </summary>
            private void InitView()
            {
                View = m_table;
                m_table.DvhMetricsListView.ItemsSource = TempDataRows;
                m_table.addNewRowButton.Click += addNewRow_Click;
                m_table.removeSelectedRowButton.Click += DeleteSelectedRowFromDataGridClick;
                m_table.moveDownButton.Click += OnMoveDownButton_Click;
                m_table.moveUpButton.Click += OnMoveUpButton_Click;
                m_table.EclipseDoseUnit = EclipseDoseUnit;
            }

            private void DeleteSelectedRowFromDataGridClick(Object sender, RoutedEventArgs e)
            {
                // Acts only when raised by the remove button itself.
                if (!sender.Equals(m_table.removeSelectedRowButton))
                {
                    return;
                }

                DataRow selectedRow = m_table.DvhMetricsListView.SelectedItem as DataRow;

                if (selectedRow == null)
                {
                    return;
                }

                // Taken before removal so the selection can move to a neighbouring row.
                int selectedIndex = TempDataRows.IndexOf(selectedRow);

                TempDataRows.Remove(selectedRow);

                // Selects the row that slid into the removed slot, or the new last row if the last
                // was removed; with 3 rows, removing index 2 leaves Count 2, so index 1 is
                // selected; removing the only row selects nothing.
                if (selectedIndex < TempDataRows.Count)
                {
                    m_table.DvhMetricsListView.SelectedIndex = selectedIndex;
                }
                else if (selectedIndex > 0)
                {
                    m_table.DvhMetricsListView.SelectedIndex = selectedIndex - 1;
                }
            }

            private void addNewRow_Click(Object sender, RoutedEventArgs e)
            {
                if (!sender.Equals(m_table.addNewRowButton))
                {
                    return;
                }

                // New rows start with a placeholder structure ID and empty fields; empty Goal and
                // Must count as valid.
                var newRow = new DataRow(EclipseDoseUnit)
                {
                    StructureId = "StructureId",
                    DvhObjective = "",
                    Goal = "",
                    Must = "",
                    Priority = "",
                };

                TempDataRows.Add(newRow);
            }

            private void OnMoveUpButton_Click(object sender, RoutedEventArgs e)
            {
                MoveItem(-1);
            }

            private void OnMoveDownButton_Click(object sender, RoutedEventArgs e)
            {
                MoveItem(+1);
            }

            /// <summary>
            /// Finds the selected row by reference and shifts it by delta; with 3 rows, moving down
            /// from index 2 gives 3, above Count - 1 = 2, so nothing changes; with no selection
            /// nothing happens.
            /// </summary>
            private void MoveItem(int delta)
            {
                for (int i = 0; i < TempDataRows.Count; i++)
                {
                    if (TempDataRows[i] == m_table.DvhMetricsListView.SelectedItem)
                    {
                        int newIndex = i + delta;
                        if (newIndex >= 0 && newIndex <= (TempDataRows.Count - 1))
                        {
                            TempDataRows.Move(i, newIndex);
                            return;
                        }
                    }
                }
            }

            #region IDesignTimeDetails Members

            /// <summary>
            /// The getter rebuilds the list from TempDataRows on every read, so it reflects unsaved
            /// edits. After SaveChanges, it returns the committed rows.
            /// </summary>
            public object Data
            {
                // Each read clears and refills the same DvhMetricsData instance from TempDataRows
                // in display order, so an object returned earlier changes with later reads.
                get
                {
                    if (m_data != null)
                    {
                        m_data.DvhMetricLimits.Clear();//Clear first.

                        if (TempDataRows.Count <= 0)
                        {
                            return m_data;
                        }

                        foreach (var row in TempDataRows)
                        {
                            DvhMetricsData.Metric newMetric;

                            newMetric = new DvhMetricsData.Metric
                            {
                                StructureId = row.StructureId,
                                DvhObjective = row.DvhObjective,
                                Goal = row.Goal,
                                Must = row.Must,
                                Priority = row.Priority,
                            };

                            m_data.DvhMetricLimits.Add(newMetric);
                        }
                    }
                    else if (m_data != null)
                    {
                        m_data.DvhMetricLimits.Clear();
                    }
                    return m_data;
                }

                // value must be a DvhMetricsData; each Metric becomes one DataRow, appended to
                // both lists as the same object after any rows they already hold.
                set
                {
                    foreach (DvhMetricsData.Metric limit in ((DvhMetricsData)value).DvhMetricLimits)
                    {
                        var newData = new DataRow(EclipseDoseUnit)
                        {
                            StructureId = limit.StructureId,
                            DvhObjective = limit.DvhObjective,
                            Goal = limit.Goal,
                            Must = limit.Must,
                            Priority = limit.Priority,
                        };

                        DataRows.Add(newData);
                        TempDataRows.Add(newData);
                    }
                }
            }

            #endregion

            public Type[] IncomingType { get; set; }
            /// <summary>
            /// Read when the table and each DataRow are built, so set it before View is first read
            /// and before Data is assigned.
            /// </summary>
            public DoseValue.DoseUnit EclipseDoseUnit { get; set; }

            /// <summary>
            /// Fails on the first working row whose objective, goal or must text the table rejects;
            /// it needs m_table, which exists only after View is read, though with no rows it
            /// returns true without touching it.
            /// </summary>
            public bool IsContentValid
            {
                get
                {
                    foreach (var row in this.TempDataRows)
                    {
                        bool dvhObjectiveIsValid = this.m_table.IsDvhObjectiveInputValid(row.DvhObjective);
                        bool goalIsValid = this.m_table.IsEvaluatorInputValid(row.Goal);
                        bool mustIsValid = this.m_table.IsEvaluatorInputValid(row.Must);
                        if (!dvhObjectiveIsValid || !goalIsValid || !mustIsValid)
                        {
                            return false;
                        }
                    }
                    return true;
                }
            }
            /// <summary>
            /// Stores a snapshot list, so later adds, removes and moves in the view leave DataRows
            /// alone until the next save.
            /// </summary>
            public void SaveChanges()
            {
                // TempDataRows keeps the committed rows, so the list view keeps showing them.
                DataRows = TempDataRows.ToList();
            }

            /// <summary>
            /// Restores which rows are shown and their order; since both lists share DataRow
            /// objects, field values edited in place are not rolled back.
            /// </summary>
            public void DiscardChanges()
            {
                TempDataRows.Clear();
                foreach (DataRow dr in DataRows)
                {
                    TempDataRows.Add(dr);
                }
            }

            public Type DataType
            {
                get { return typeof(DvhMetricsData); }
            }

            /// <summary>
            /// Builds the table on first read with the current EclipseDoseUnit and wires it; later
            /// reads return the same control.
            /// </summary>
            public UserControl View
            {
                get
                {
                    if (m_table == null)
                    {
                        m_table = new DvhMetricsTable(EclipseDoseUnit);
                        InitView();
                    }

                    return m_table;
                }
                set
                {
                    // A value that is not a DvhMetricsTable leaves the field null, so the next
                    // read builds a new table.
                    m_table = value as DvhMetricsTable;
                }
            }

            /// <summary>
            /// One editable table line whose text fields are parsed by a validator bound to the
            /// dose unit given at construction.
            /// </summary>
            public class DataRow : INotifyPropertyChanged, INotifyDataErrorInfo
            {
                public DataRow(DoseValue.DoseUnit eclipseDoseUnit)
                {
                    m_validator = new InputValidator(eclipseDoseUnit);
                }

                public string StructureId { get; set; }
                public string DvhObjective { get; set; }
                public string Goal { get; set; }
                public string Must { get; set; }
                public string Priority { get; set; }

                /// <summary>
                /// Returns messages for DvhObjective, Goal or Must, or null when there are none or
                /// for any other name; an objective passes if it parses with or without an
                /// evaluation point, and a blank Goal or Must passes unparsed.
                /// </summary>
                public System.Collections.IEnumerable GetErrors(string propertyName)
                {
                    List<string> errorsForName = new List<string>();

                    if (propertyName == "DvhObjective")
                    {
                        DvhObjectiveWithMetric? dvhMetric = this.m_validator.GetDvhMetric(this.DvhObjective);
                        DvhMetricWithoutLimit? dvhMetricWithoutLimit = this.m_validator.GetDvhMetricWithoutEvalPoint(this.DvhObjective);
                        if (!dvhMetric.HasValue && !dvhMetricWithoutLimit.HasValue)
                        {
                            errorsForName.Add("DVH objective is invalid");
                        }
                    }

                    if (propertyName == "Goal")
                    {
                        if (!string.IsNullOrWhiteSpace(this.Goal))
                        {
                            Metric? goalLimit = this.m_validator.GetDvhLimit(this.Goal);
                            if (!goalLimit.HasValue)
                            {
                                errorsForName.Add("Goal-limit is invalid.");
                            }
                        }
                    }

                    if (propertyName == "Must")
                    {
                        if (!string.IsNullOrWhiteSpace(this.Must))
                        {
                            Metric? mustLimit = this.m_validator.GetDvhLimit(this.Must);
                            if (!mustLimit.HasValue)
                            {
                                errorsForName.Add("Must-limit is invalid.");
                            }
                        }
                    }
                    // Null, not an empty list, means no errors; HasErrors and the Is*Valid
                    // properties test for null.
                    if (errorsForName.Count != 0)
                    {
                        return errorsForName;
                    }

                    return null;
                }

                public bool HasErrors
                {
                    // Re-parses the fields on every read and stops at the first one with errors.
                    get { return GetErrors("DvhObjective") != null || GetErrors("Goal") != null || GetErrors("Must") != null; }
                }

                public bool IsDvhObjectiveValid
                {
                    get
                    {
                        return GetErrors("DvhObjective") == null;
                    }
                }

                public bool IsGoalValid
                {
                    get
                    {
                        return GetErrors("Goal") == null;
                    }
                }
                public bool IsMustValid
                {
                    get
                    {
                        return GetErrors("Must") == null;
                    }
                }

                private void  RaisePropertyChanged(string propertyName)
                {
                    PropertyChangedEventHandler handler = PropertyChanged;
                    if (handler != null)
                    {
                        handler(this, new PropertyChangedEventArgs(propertyName));
                    }
                }

                private void RaiseErrorsChanged(string propertyName)
                {
                    EventHandler<DataErrorsChangedEventArgs> handler = ErrorsChanged;
                    if (handler != null)
                    {
                        handler(this, new DataErrorsChangedEventArgs(propertyName));
                    }
                }

                public event PropertyChangedEventHandler PropertyChanged;
                public event EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;
                /// <summary>
                /// Set once in the constructor and used for all parsing in GetErrors.
                /// </summary>
                private readonly InputValidator m_validator;
            }
        }

        #endregion
    }

    #endregion
}
