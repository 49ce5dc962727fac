/*
 * Wraps a PropertyPathWithDisplayName as a bindable row. Changes to the path, display name or root
 * type raise PropertyChanged with a null property name. A context menu is attached with
 * DoContextMenuSelection; after that, each change it reports copies its SelectedPath into the row
 * and clears the display name. The PropertyChanged event keeps its handlers in a private delegate
 * field updated with compare-and-swap loops.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Controls;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public class DataRow : INotifyPropertyChanged
    {
        /// <summary>
        /// Backing delegate for the custom PropertyChanged accessors, invoked directly by
        /// OnPropertyChanged.
        /// </summary>
        private PropertyChangedEventHandler PropertyChangedImplementation;
        public DataRow(PropertyPathWithDisplayName propertyPathWithDisplayName)
        {
            PropertyPathWithDisplayName = propertyPathWithDisplayName;
        }

        /// <summary>
        /// Each call adds another subscription, so attaching the same menu twice makes the handler
        /// run twice per change.
        /// </summary>
        public void DoContextMenuSelection(PropertyPathContextMenu contextMenu)
        {
            contextMenu.PropertyChanged += OnContexMenuPropertyChanged;
        }

        /// <summary>
        /// The path is reset only if the new type differs from the current root, does not derive
        /// from or implement it, and does not equal the type
        /// PropertyPath.GetGenericTypeIfIEnumerable gives for it. E.g. a root of Base with a new
        /// type Derived passes IsAssignableFrom, so the selection is kept; an unrelated type
        /// replaces it with a fresh PropertyPath and the old selection is lost.
        /// </summary>
        public void UpdateRootType(Type newRootType)
        {
            var currentRootType = PropertyPathWithDisplayName.PropertyPath.RootType;
            if ((currentRootType != newRootType) &&
                (!currentRootType.IsAssignableFrom(newRootType)) &&
                (currentRootType != PropertyPath.GetGenericTypeIfIEnumerable(newRootType)))
            {
                PropertyPathWithDisplayName.PropertyPath = new PropertyPath(newRootType);
                OnPropertyChanged();
            }
        }

        private void OnContexMenuPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The sender must be a PropertyPathContextMenu; any other sender makes the as-cast
            // null and this line throws.
            PropertyPathWithDisplayName.PropertyPath = (sender as PropertyPathContextMenu).SelectedPath;
            // The display name is cleared so a label chosen for the old path does not stay on the
            // new one.
            PropertyPathWithDisplayName.DisplayName = string.Empty;
            OnPropertyChanged();
        }

        public string PropertyDisplayName
        {
            get { return PropertyPathWithDisplayName.DisplayName; }
            set
            {
                PropertyPathWithDisplayName.DisplayName = value;
                OnPropertyChanged();
            }
        }

        public string SelectionAsString
        {
            // Joins the path's property names with dots, e.g. Plan and Beams give "Plan.Beams"; no
            // properties give an empty string.
            get { return string.Join(".", PropertyPathWithDisplayName.PropertyPath.Properties); }
        }

        /// <summary>
        /// A null property name in PropertyChangedEventArgs tells WPF bindings that all properties
        /// of the row may have changed.
        /// </summary>
        private void OnPropertyChanged()
        {
            if (PropertyChangedImplementation != null)
            {
                PropertyChangedImplementation(this, new PropertyChangedEventArgs(null));
            }
        }

        public PropertyPathWithDisplayName PropertyPathWithDisplayName { get; private set; }

        /// <summary>
        /// Each accessor snapshots the field, builds the combined or reduced delegate, and stores
        /// it with CompareExchange only if the field still equals the snapshot; otherwise it
        /// retries with the value found. This keeps concurrent adds and removes from overwriting
        /// each other.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler handler = PropertyChangedImplementation;
                PropertyChangedEventHandler comparand;
                do
                {
                    comparand = handler;
                    var newHandler = (PropertyChangedEventHandler)Delegate.Combine(comparand, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref PropertyChangedImplementation, newHandler, comparand);
                } while (!ReferenceEquals(handler, comparand));
            }
            remove
            {
                PropertyChangedEventHandler handler = PropertyChangedImplementation;
                PropertyChangedEventHandler comparand;
                do
                {
                    comparand = handler;
                    // Removing a handler that was never added leaves the invocation list
                    // unchanged.
                    var newHandler = (PropertyChangedEventHandler)Delegate.Remove(comparand, value);
                    handler = System.Threading.Interlocked.CompareExchange(ref PropertyChangedImplementation, newHandler, comparand);
                } while (!ReferenceEquals(handler, comparand));
            }
        }
    }
}
