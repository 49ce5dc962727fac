/*
 * A Panel that lays out a forest of CourseTree objects. Each node gets a ContentControl whose
 * content is the node, and the pairs are kept in _children keyed by node. MeasureOverride first
 * syncs those children with the nodes enumerated from every tree's Root; then both layout passes
 * walk each tree recursively, placing the trees side by side from left to right in PositionIndex
 * order. Within a tree, a node's Next1 subtree sits directly below it, and its Next2 subtree sits
 * below it and shifted right by the node's width. Changes to the Trees value, to its collection,
 * or to any node's Next1 or Next2 invalidate measure.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using LanriRen.AFW.Shared;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning;

namespace item.FenriVo.Wpf.Controls
{
    public class CourseTreePanel : Panel
    {
        #region DependencyProperties

        public static readonly DependencyProperty TreesProperty = DependencyProperty.Register(
            "Trees",
            typeof(IEnumerable<CourseTree>),
            typeof(CourseTreePanel),
            new PropertyMetadata(OnTreesChanged));

        #endregion DependencyProperties
        
        #region Properties

        public IEnumerable<CourseTree> Trees
        {
            get { return (IEnumerable<CourseTree>)GetValue(TreesProperty); }
            set { SetValue(TreesProperty, value); }
        }

        #endregion Properties
    
        #region Child

        private class Child
        {
            #region Properties

            public CourseTreeNode Node { get; private set; }

            public FrameworkElement Element { get; private set; }

            #endregion Properties
            #region Constructors

            public Child(CourseTreeNode node, FrameworkElement element)
            {
                Node = node;
                Element = element;
            }

            #endregion Constructors
        }

        #endregion Child

        #region Attributes

        /// <summary>
        /// Holds each node's element and owns the PropertyChanged subscription on that node, which
        /// RemoveChild detaches.
        /// </summary>
        private readonly Dictionary<CourseTreeNode, Child> _children = new Dictionary<CourseTreeNode, Child>();
        
        #endregion Attributes

        #region Constructors
        
        public CourseTreePanel()
        {
            // Unloading detaches from the collection and from every node and drops all elements.
            // Loaded removes the handler before adding it, so a subscription already made by
            // OnTreesChanged is not doubled, and then remeasures to rebuild the elements.
            Unloaded += (sender, e) =>
            {
                if (Trees is INotifyCollectionChanged collection)
                    collection.CollectionChanged -= OnTreeCollectionChanged;
                ClearChildren();
            };
            Loaded += (sender, e) =>
            {
                if (Trees is INotifyCollectionChanged collection)
                {
                    collection.CollectionChanged -= OnTreeCollectionChanged;
                    collection.CollectionChanged += OnTreeCollectionChanged;
                }
                InvalidateMeasure();
            };
        }

        #endregion Constructors

        #region Private methods

        /// <summary>
        /// Diffs against a copy: each enumerated node is struck from the copy, or gets an element
        /// if it had none, and whatever is left in the copy belongs to nodes no longer present and
        /// is removed. A node enumerated twice is missing from the copy the second time, so
        /// CreateChild adds it again and Dictionary.Add throws; each node must appear only once.
        /// </summary>
        private void UpdateChildren()
        {
            if (Trees == null)
            {
                ClearChildren();
                return;
            }

            var set = new Dictionary<CourseTreeNode, Child>(_children);
            
            foreach (var node in Trees.SelectMany(x => x.Root))
            {
                if (!set.Remove(node))
                    CreateChild(node);
            }

            foreach (var child in set.Values)
                RemoveChild(child);
        }

        private void ClearChildren()
        {
            // ToList takes a snapshot because RemoveChild modifies _children during the loop.
            foreach (var child in _children.Values.ToList())
                RemoveChild(child);
        }

        private void CreateChild(CourseTreeNode node)
        {
            var element = new ContentControl
            {
                Content = node,
                Focusable = false,
            };
            // With TabNavigation set to Once, Tab treats this element and its contents as a single
            // stop.
            element.SetValue(KeyboardNavigation.TabNavigationProperty, KeyboardNavigationMode.Once);
            var child = new Child(node, element);
            
            node.PropertyChanged += OnNodePropertyChanged;
            InternalChildren.Add(element);
            _children.Add(node, child);
        }

        private void RemoveChild(Child child)
        {
            child.Node.PropertyChanged -= OnNodePropertyChanged;
            InternalChildren.Remove(child.Element);
            _children.Remove(child.Node);
        }

        #endregion Private methods
    
        #region Protected methods

        /// <summary>
        /// Children must be synced here first, since the recursive Measure looks up every root,
        /// Next1 and Next2 in _children and throws KeyNotFoundException for a node that no Root
        /// enumeration produced. ArrangeOverride does no syncing and relies on this pass.
        /// </summary>
        protected override Size MeasureOverride(Size availableSize)
        {
            UpdateChildren();

            if (Trees == null)
                return new Size(0, 0);

            var size = new Size();

            foreach (var root in Trees.Select(x => x.Root).OrderBy(x => x.PositionIndex))
            {
                var treeSize = Measure(_children[root]);
                size.Width += treeSize.Width;
                size.Height = Math.Max(size.Height, treeSize.Height);
            }

            return size;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            if (Trees == null)
                return new Size(0, 0);
            
            var index = 0;
            var size = new Size();

            foreach (var root in Trees.Select(x => x.Root).OrderBy(x => x.PositionIndex))
            {
                var treeSize = Arrange(_children[root], new Point(size.Width, 0), ref index);
                size.Width += treeSize.Width;
                size.Height = Math.Max(size.Height, treeSize.Height);
            }

            return size;
        }

        #endregion Protected methods
        #region Private recursive layout methods

        private Size Measure(Child child)
        {
            // Subtrees are measured first because the element's MinWidth comes from the Next1
            // subtree's width. That minimum keeps the element at least as wide as that subtree, so
            // a Next2 subtree placed at the element's right edge in Arrange starts to the right of
            // the Next1 subtree.
            var node1Size = child.Node.Next1 != null ? Measure(_children[child.Node.Next1]) : new Size(0, 0);
            var node2Size = child.Node.Next2 != null ? Measure(_children[child.Node.Next2]) : new Size(0, 0);
            
            // Make the element at least as wide as its first subtree
            child.Element.MinWidth = node1Size.Width;
            // Measured with infinite space, so each element takes its desired size whatever
            // availableSize is.
            child.Element.Measure(new Size (double.PositiveInfinity, double.PositiveInfinity));

            return GetTreeSize(child.Element.DesiredSize, node1Size, node2Size);
        }

        /// <summary>
        /// Places nodes in pre-order (the node, then its Next1 subtree, then its Next2 subtree),
        /// with index counting up across all trees. Example: a root of 50×20 at (0,0) puts Next1 at
        /// (0,20) and Next2 at (50,20).
        /// </summary>
        private Size Arrange(Child child, Point position, ref int index)
        {
            var node1Size = new Size(0, 0);
            var node2Size = new Size(0, 0);

            // A negative ZIndex draws earlier nodes, such as a parent, above later ones that
            // overlap them; TabIndex follows the same pre-order.
            child.Element.SetValue(ZIndexProperty, -index);
            child.Element.SetValue(KeyboardNavigation.TabIndexProperty, index++);
            child.Element.Arrange(new Rect(position, child.Element.DesiredSize));
            
            position.Y += child.Element.ActualHeight;

            if (child.Node.Next1 != null)
                node1Size = Arrange(_children[child.Node.Next1], position, ref index);

            if (child.Node.Next2 != null)
            {
                position.X += child.Element.ActualWidth;
                node2Size = Arrange(_children[child.Node.Next2], position, ref index);
            }

            return GetTreeSize(child.Element.DesiredSize, node1Size, node2Size);
        }

        private Size GetTreeSize(Size element, Size leftTree, Size rightTree)
        {
            // Example: element 50×20, left 60×40, right 30×70 gives max(50 + 30, 60) = 80 wide and
            // 70 + 20 = 90 high.
            return new Size(
                Math.Max(element.Width + rightTree.Width, leftTree.Width),
                Math.Max(leftTree.Height, rightTree.Height) + element.Height);
        }

        #endregion Private recursive layout methods
        #region Event handlers

        /// <summary>
        /// Only the links between nodes affect layout; changes to any other property are ignored.
        /// </summary>
        private void OnNodePropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Next1" || e.PropertyName == "Next2")
                InvalidateMeasure();
        }

        private void OnTreeCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            InvalidateMeasure();
        }

        /// <summary>
        /// Moves the collection subscription from the old value to the new one; a value that does
        /// not raise CollectionChanged is still laid out but is not watched.
        /// </summary>
        private static void OnTreesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var layout = d as CourseTreePanel;

            if (e.OldValue is INotifyCollectionChanged oldCollection)
                oldCollection.CollectionChanged -= layout.OnTreeCollectionChanged;

            if (e.NewValue is INotifyCollectionChanged newCollection)
                newCollection.CollectionChanged += layout.OnTreeCollectionChanged;

            layout.InvalidateMeasure();
        }

        #endregion Event handlers
    }
}
