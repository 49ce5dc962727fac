/*
 * Provides a WPF editor for a table definition: a list of columns, each a property path with a
 * display name, built on a root type, plus a caption mode and a single-table option. The rows live
 * in one observable collection bound to the list view, so every add, delete, move or refill shows
 * up at once. The host loads rows with SetPropertyList and reads them back with GetPropertyList.
 * SetRootType retargets existing rows, and the defaults button appends preset columns picked from
 * the root type. Two caption check boxes set the caption mode, which enables the custom caption
 * box or clears and disables it.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
  /// <summary>
  /// Interaction logic for ToTableDetailsView.xaml
  /// </summary>
  public partial class ToTableDetailsView : UserControl
  {
    /// <summary>
    /// Backing store for the list view; the same instance stays bound for the control's lifetime.
    /// </summary>
    ObservableCollection<DataRow> m_rows = new ObservableCollection<DataRow>();
    CaptionModeEnum m_captionMode;
    /// <summary>
    /// Type that new property paths start from; typeof(object) stands for a root type that is not
    /// known yet.
    /// </summary>
    Type m_rootType;

    public ToTableDetailsView()
    {
      // Set before any row can be added, so the add button works even if SetRootType is never
      // called.
      m_rootType = typeof(object);
      InitializeComponent();
      // Bound once here; SetPropertyList refills this collection instead of replacing it, which
      // keeps the binding valid.
      m_propertiesListView.ItemsSource = m_rows;
    }

    public string CustomCaptionText
    {
      get
      {
        return m_customCaptionTextBox.Text;
      }
      set
      {
        m_customCaptionTextBox.Text = value;
      }
    }

    public CaptionModeEnum CaptionMode
    {
      get
      {
        return m_captionMode;
      }
      set
      {
        m_captionMode = value;
        // Syncs the check boxes and the caption text box to the new mode right away.
        InitCaptionMode();
      }
    }

    public bool IsSingleTableSelected
    {
      get
      {
        return m_isSingleTableSelected.IsChecked.Value;
      }
      set
      {
        m_isSingleTableSelected.IsChecked = value;
      }
    }

    public void SetRootType(Type type)
    {
      m_rootType = type;

      // A collection root cannot be a single table, so the option is hidden and unchecked, and
      // IsSingleTableSelected then reads false.
      if (typeof(System.Collections.IEnumerable).IsAssignableFrom(m_rootType))
      {
        m_isSingleTableSelected.Visibility = Visibility.Hidden;
        m_isSingleTableSelected.IsChecked = false;
      }

      // The following is kind of a hack since type unknown may also mean
      // table of unknown newly created resource extension
      if (m_rootType == typeof(object))
      {
        // Don't update!
        return;
      }
      // Existing rows are retargeted only for a concrete type; with typeof(object) they keep
      // whatever root they had.
      foreach (DataRow row in m_rows)
      {
        row.UpdateRootType(type);
      }
    }

    public void SetPropertyList(IEnumerable<PropertyPathWithDisplayName> properties)
    {
      // Replaces all rows in the order given; duplicates are kept and empty input leaves an empty
      // list.
      m_rows.Clear();
      foreach (PropertyPathWithDisplayName property in properties)
      {
        m_rows.Add(new DataRow(property));
      }
    }

    public IEnumerable<PropertyPathWithDisplayName> GetPropertyList()
    {
      // Deferred LINQ query: it reflects the rows as they are when it is enumerated, not when it
      // is called.
      return m_rows.Select(row => row.PropertyPathWithDisplayName);
    }

    void OnAddNewRow_Click(object sender, RoutedEventArgs e)
    {
      // SetRootType stores whatever it is given, including null, so new rows fall back to object
      // here.
      if (m_rootType == null)
      {
        m_rootType = typeof(object);
      }
      // A new row starts as an empty path on the root type with an empty display name, to be
      // filled in through its context menu.
      var newRow = new PropertyPathWithDisplayName { PropertyPath = new PropertyPath(m_rootType), DisplayName = string.Empty };
      m_rows.Add(new DataRow(newRow));
    }

    void OnDeleteSelectedRow_Click(object sender, RoutedEventArgs e)
    {
      var dataRow = m_propertiesListView.SelectedItem as DataRow;
      if (dataRow == null)
      {
        return;
      }
      // Index is taken before removal so the selection can move to a neighbour. With five rows,
      // deleting row 2 selects the row that followed it (now index 2), while deleting row 4
      // selects index 3; deleting the only row leaves nothing selected.
      int index = m_rows.IndexOf(dataRow);
      m_rows.Remove(dataRow);

      // Try to preserve selected index, move to next or previous row
      if (index < m_rows.Count)
      {
        m_propertiesListView.SelectedIndex = index;
      }
      else if (index > 0)
      {
        m_propertiesListView.SelectedIndex = index - 1;
      }
    }

    void OnMoveUpButton_Click(object sender, RoutedEventArgs e)
    {
      MoveItem(-1);
    }

    void OnMoveDownButton_Click(object sender, RoutedEventArgs e)
    {
      MoveItem(+1);
    }

    /// <summary>
    /// Finds the selected row by reference with a linear scan, then shifts it by delta (-1 up, +1
    /// down). Moving the first row up targets -1 and moving the last row down targets Count, and
    /// both are ignored. ObservableCollection.Move keeps the same item, so the list view's
    /// selection follows it.
    /// </summary>
    void MoveItem(int delta)
    {
      // Okay, this is pathetically stupid... but I don't know better solution which
      // would also have good performance...
      for (int i = 0; i < m_rows.Count; ++i)
      {
        if (m_rows[i] == m_propertiesListView.SelectedItem)
        {
          int moveToIndex = i + delta;
          if (moveToIndex >= 0 && moveToIndex <= m_rows.Count - 1)
          {
            m_rows.Move(i, moveToIndex);
          }
          break;
        }
      }
    }

    void InitCaptionMode()
    {
      // A mode other than Custom or Default leaves both boxes as they are, yet the text box is
      // still cleared and disabled, since only Custom enables it.
      if (m_captionMode == CaptionModeEnum.Custom)
      {
        m_customCaptionCheckbox.IsChecked = true;
      }
      else if (m_captionMode == CaptionModeEnum.Default)
      {
        m_defaultCaptionCheckbox.IsChecked = true;
      }
      UpdateCaptionTextBox();
    }

    private void OnCaptionModeChecked(object sender, RoutedEventArgs e)
    {
      // A sender that is neither box is treated as Default.
      CaptionModeEnum captionMode = CaptionModeEnum.Default;

      if (sender == m_defaultCaptionCheckbox)
      {
        captionMode =CaptionModeEnum.Default;
      }
      else if (sender == this.m_customCaptionCheckbox)
      {
        captionMode = CaptionModeEnum.Custom;
      }

      // Acts only on a real change, so re-checking the current mode neither clears nor re-enables
      // the text box.
      if (captionMode != m_captionMode)
      {
        m_captionMode = captionMode;
        UpdateCaptionTextBox();
      }
    }

    void UpdateCaptionTextBox()
    {
      if (m_captionMode == CaptionModeEnum.Custom)
      {
        m_customCaptionTextBox.IsEnabled = true;
      }
      else
      {
        // Leaving Custom discards the typed caption, so CustomCaptionText then returns an empty
        // string.
        m_customCaptionTextBox.Text = string.Empty;
        m_customCaptionTextBox.IsEnabled = false;
      }
    }

    void OnOpenContextMenuButton_Click(object sender, RoutedEventArgs e)
    {
      var button = sender as FrameworkElement;
      // Each row's button gets its DataRow as data context from the list item template; any other
      // context ends here.
      var dataRow = button.DataContext as DataRow;

      if (dataRow == null)
      {
        return;
      }

      // A fresh menu is built on every click from the row's current path and attached to the
      // button before the row wires up its selection handling. Only then is the menu opened.
      var contextMenu = new PropertyPathContextMenu(dataRow.PropertyPathWithDisplayName.PropertyPath);
      button.ContextMenu = contextMenu;

      dataRow.DoContextMenuSelection(contextMenu);

      button.ContextMenu.IsOpen = true;
    }

    /// <summary>
    /// Turns a lambda such as p =&gt; p.Course.Id into a property path string by matching the
    /// expression body text: "p.Course.Id" yields "Course.Id". A boxed value-type member shows up
    /// wrapped in Convert(...), so a second pattern strips that wrapper. The lambda parameter must
    /// be named p, otherwise neither pattern matches and null is returned.
    /// </summary>
    string AsString<T>(System.Linq.Expressions.Expression<Func<T, Object>> expr)
    {
      var body = expr.Body.ToString();

      // "p.PlanNormalizationMethod" or "Convert(p.MLC, String)"
      var m = System.Text.RegularExpressions.Regex.Match(body, @"^p\.(.*)$");
      if (m.Success)
      {
        return m.Groups[1].Value;
      }

      m = System.Text.RegularExpressions.Regex.Match(body, @"^Convert\(p\.(.*)\)$");
      if (m.Success)
      {
        return m.Groups[1].Value;
      }
      return null;
    }
    void OnAddDefaultsButton_Click(object sender, RoutedEventArgs e)
    {
      // Uses the element type of a collection root, so a list of plans or beams also gets the
      // presets, while the preset paths are still built on m_rootType itself.
      Type rootType = PropertyPath.GetGenericTypeIfIEnumerable(m_rootType);
      // Presets are appended to the existing rows, so pressing the button twice adds every column
      // twice.
      if (typeof(PlanSetup).IsAssignableFrom(rootType))
      {
        // Add some default...
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.Course.Id)),
          DisplayName = "Course ID"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.Id)),
          DisplayName = "Plan ID"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p=>p.DosePerFraction)),
          DisplayName = "Dose per Fraction"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.NumberOfFractions)),
          DisplayName = "Number of Fractions"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.TotalDose)),
          DisplayName = "Total Dose"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.TreatmentPercentage)),
          DisplayName = "Treatment Percentage"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.PrimaryReferencePoint.Id)),
          DisplayName = "Primary Reference Point ID"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.PlanNormalizationMethod)),
          DisplayName = "Plan Normalization Mode"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<PlanSetup>(p => p.PlanNormalizationValue)),
          DisplayName = "Plan Normalization Value"
        }));
      }
      else if (typeof(Beam).IsAssignableFrom(rootType))
      {
        // Beam presets, several of which read from the first control point.
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.Id)),
          DisplayName = "Field ID"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.Technique.Id)),
          DisplayName = "Technique"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.TreatmentUnit.Id)),
          DisplayName = "Treatment Unit"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.EnergyModeDisplayName)),
          DisplayName = "Energy"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.MLCPlanType)),
          DisplayName = "MLC"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.WeightFactor)),
          DisplayName = "Field Weight"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.TreatmentUnit.MachineScaleDisplayName)),
          DisplayName = "Scale"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.ControlPoints.First().GantryAngle)),
          DisplayName = "CP1 GantryRtn"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.ControlPoints.First().CollimatorAngle)),
          DisplayName = "CP1 CollRtn"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.ControlPoints.First().PatientSupportAngle)),
          DisplayName = "CP1 Patient Support Angle"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.Wedges)),
          DisplayName = "Wedge"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.ControlPoints.First().JawPositions)),
          DisplayName = "CP1 Jaws"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.IsocenterPosition)),
          DisplayName = "Isocenter"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.SSD)),
          DisplayName = "Calculated SSD"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.Meterset)),
          DisplayName = "Meterset"
        }));
        m_rows.Add(new DataRow(new PropertyPathWithDisplayName
        {
          PropertyPath = new PropertyPath(m_rootType, AsString<Beam>(p => p.DoseRate)),
          DisplayName = "Dose rate"
        }));
      }
      else
      {
        // General rule: usually the properties ending into Id are useable in generic case...
        try
        {
          // GetProperty throws AmbiguousMatchException when more than one public property is named
          // Id, for example one that hides a base class property; that case is reported below and
          // no row is added.
          if (rootType.GetProperty("Id") != null)
          {
            m_rows.Add(new DataRow(new PropertyPathWithDisplayName
            {
              PropertyPath = new PropertyPath(rootType, "Id"),
              DisplayName = "Id"
            }));
          }
        }
        catch (System.Reflection.AmbiguousMatchException ex)
        {
          // Shows the message; the defaults action adds no row in this case.
          MessageBox.Show("More than one property with name Id found: " + ex.Message);
        }
      }
    }
  }
}
