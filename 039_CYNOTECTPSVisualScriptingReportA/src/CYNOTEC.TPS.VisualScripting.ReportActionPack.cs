using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Xml.Serialization;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using System.ComponentModel;
using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// Carries the property for its level plus a link to the parent item, which is all
    /// OnMenuItemClick needs to rebuild the full path.
    /// </summary>
    public class MenuItemEx : MenuItem
    {
        public MenuItemEx( PropertyInfoEx pinfo, MenuItemEx parentMenu )
              : base()
        {
            this.PropertyInfo = pinfo;
            this.Header = pinfo.Name;
            this.ParentMenu = parentMenu;
        }

        public PropertyInfoEx PropertyInfo { get; private set; }
        public MenuItemEx ParentMenu { get; private set; }
        public bool SubMenuComplete { get; set; }
        public bool IsParentSelectorItem { get; set; }
    }

    /// <summary>
    /// Nested levels are created only when a submenu opens, one level deeper than what is
    /// displayed.
    /// </summary>
    public class PropertyPathContextMenu : ContextMenu
    {
        public PropertyPathContextMenu( PropertyPath path )
              : base()
        {
            m_path = path;

            // Collections are filtered out at every level, so a path never passes through an
            // enumerable property.
            var properties = PropertyPath.GetAvailableProperties( path.RootType, PropertyPath.SearchFilter.RemoveCollections );
            AddMenuItems( null, this.Items, properties );
        }

        public event PropertyChangedEventHandler PropertyChanged;


        private void AddMenuItems( MenuItemEx parentMenu, ItemCollection items, IEnumerable<PropertyInfoEx> properties )
        {
            // Add 'level-up' selector if this is a submenu, and the previous type was not a collection type
            // User can then select which type in the path he wants.
            if (parentMenu != null && !parentMenu.PropertyInfo.IsTypeIEnumerable) {
                // The selector reuses the parent's property and grandparent, so clicking it yields
                // the path ending at the parent, not a child.
                var item = new MenuItemEx( parentMenu.PropertyInfo, parentMenu.ParentMenu );
                item.IsParentSelectorItem = true;
                item.Click += OnMenuItemClick;
                items.Add(item);

                items.Add(new Separator());
            }

            // Add properties as child entries
            foreach (var property in properties) {
                var item = new MenuItemEx( property, parentMenu );

                item.SubmenuOpened += OnSubmenuOpened;
                items.Add( item );

                // 'Lazy eval' - if this is the first menu level, we create the second level now because the
                // call to SubmenuOpened is not synchronous and if we wait until then the tree would be leaf-less at that point.
                if (parentMenu==null) {
                    var lowerLevelProperties = PropertyPath.GetAvailableProperties( property, PropertyPath.SearchFilter.RemoveCollections );

                    if (lowerLevelProperties.Any()) {
                        AddMenuItems( item, item.Items, lowerLevelProperties );
                    }
                    else {
                        // If this type has no children, this is the end of the line and we need an OnClick as well
                        item.Click += OnMenuItemClick;
                    }
                }
            }
        }

        private void OnSubmenuOpened( object sender, RoutedEventArgs e )
        {
            var menuItem = sender as MenuItemEx;
            // SubMenuComplete keeps a reopened submenu from appending a second copy of its
            // children's items.
            if (menuItem!=null && !menuItem.SubMenuComplete) {
                menuItem.SubMenuComplete = true;

                // Reading Items before the loop is kept in place; the loop below reads it again
                // regardless.
                var dummy = menuItem.Items;

                // Children are built one level ahead, so the items shown on open already carry
                // their own submenus and are never leaf-less while displayed.
                foreach (var item in menuItem.Items.OfType<MenuItemEx>()) {
                    // Selector items repeat the parent property; expanding them would nest the
                    // same level again.
                    if (!item.IsParentSelectorItem) {
                        var properties = PropertyPath.GetAvailableProperties( item.PropertyInfo, PropertyPath.SearchFilter.RemoveCollections );

                        if (properties.Any()) {
                            AddMenuItems( item, item.Items, properties );
                        }
                        else {
                            // If this type has no children, this is the end of the line and we need an OnClick as well
                            item.Click += OnMenuItemClick;
                        }
                    }
                }
            }
        }

        private void OnMenuItemClick( object sender, RoutedEventArgs e )
        {
            var list = new List<PropertyInfoEx>();
            var menuItem = sender as MenuItemEx;

            if (menuItem != null) {
                // The path is rebuilt leaf to root by inserting at index 0, giving root-first
                // order; e.g. clicking C under B under A gives [A, B, C].
                list.Insert( 0, menuItem.PropertyInfo );

                while (menuItem.ParentMenu != null) {
                    menuItem = menuItem.ParentMenu;
                    list.Insert( 0, menuItem.PropertyInfo );
                }
            }

            // An unrecognized sender produces an empty list, so the path collapses to just the
            // root type.
            m_path = new PropertyPath( m_path.RootType, list );

            var handler = PropertyChanged;
            if (handler != null) {
                handler( this, new PropertyChangedEventArgs( "SelectedPath" ) );
            }
        }

        /// <summary>
        /// Raised as "SelectedPath" after each leaf or selector click.
        /// </summary>
        public PropertyPath SelectedPath { get { return m_path; } }

        private PropertyPath m_path;
    }
}
