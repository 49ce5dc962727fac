/*
 * Models the course program as a graph of positions, each with up to two successors, and raises a
 * property notification whenever a successor changes so that bindings follow edits. Enumeration
 * walks the graph depth-first from the node itself and follows Next1's branch before Next2's. It
 * skips nulls and nodes it has already seen, so shared successors and cycles are yielded once and
 * the walk always ends.
 */
using System.Collections;
using System.Collections.Generic;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning
{
    /// <summary>
    /// A position of the course program and the positions that follow it (Next1, Next2).
    /// Enumerating a node gives it and every node reachable from it, each once.
    /// </summary>
    public class CourseTreeNode : WpfModel, IEnumerable<CourseTreeNode>
    {
        private CourseTreeNode _next1;
        private CourseTreeNode _next2;

        public int PositionIndex { get; set; }

        public CourseTreeNode Next1
        {
            get { return _next1; }
            set
            {
                _next1 = value;
                OnPropertyChanged(() => Next1);
            }
        }

        public CourseTreeNode Next2
        {
            get { return _next2; }
            set
            {
                _next2 = value;
                OnPropertyChanged(() => Next2);
            }
        }

        /// <summary>
        /// Example: A has Next1 B and Next2 C, and B has Next1 C. The walk yields A, B, C, and C is
        /// skipped when it is popped a second time from A's push.
        /// </summary>
        public IEnumerator<CourseTreeNode> GetEnumerator()
        {
            var visited = new HashSet<CourseTreeNode>();
            var pending = new Stack<CourseTreeNode>();
            pending.Push(this);
            while (pending.Count > 0)
            {
                var node = pending.Pop();
                if (node == null || !visited.Add(node))
                    continue;
                yield return node;
                pending.Push(node.Next2);
                pending.Push(node.Next1);
            }
        }

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
