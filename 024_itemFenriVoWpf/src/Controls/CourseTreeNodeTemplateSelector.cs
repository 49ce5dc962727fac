/*
 * Picks a template by exact runtime type: a MultiEditTreeNode gets MultipleNodesTemplate, and
 * anything else, including null and subclasses of MultiEditTreeNode, gets SingleNodeTemplate.
 */
using System.Windows;
using System.Windows.Controls;
using item.FenriVo.Wpf.ViewModels.FunctionalAreas.Positioning;

namespace item.FenriVo.Wpf.Controls
{
    public class CourseTreeNodeTemplateSelector : DataTemplateSelector
    {

        #region Properties

        
        public DataTemplate SingleNodeTemplate { get; set; }

        public DataTemplate MultipleNodesTemplate { get; set; }

        #endregion

        #region Method

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item?.GetType() == typeof(MultiEditTreeNode))
            {
                return MultipleNodesTemplate;
            }

            return SingleNodeTemplate;

        }




        #endregion
    }
}
