/*
 * Describes one piece of data a DragDropContainer offers when a drag starts from it. At drag start
 * the container refreshes any binding on Parameter and stores Parameter in the drag DataObject
 * under the inherited DataFormat. It also adds the inherited Action to the effects the source
 * allows. The nested Collection is what the container's DragDefinitions property holds, and its
 * constructor is internal, so only this assembly can create one.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// ドラッグ時にセットするデータの情報
    /// </summary>
    public class DragDefinition : DragDropDefinition
    {
        #region Constants

        /// <summary>
        /// Parameter プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty ParameterProperty = DependencyProperty.Register(
            "Parameter", typeof(object), typeof(DragDefinition));

        #endregion


        #region Properties

        /// <summary>
        /// 渡したいデータ
        /// </summary>
        public object Parameter
        {
            // Parameter is registered without metadata, so it reads null until it is set or bound.
            get { return this.GetValue(DragDefinition.ParameterProperty); }
            set { this.SetValue(DragDefinition.ParameterProperty, value); }
        }

        #endregion


        #region Constructors

        /// <summary>
        /// インスタンス コンストラクタ
        /// </summary>
        public DragDefinition()
        {
        }

        #endregion


        #region Specialized

        /// <summary>
        /// DragDefinition のコレクションを格納するクラス
        /// </summary>
        public class Collection : ObservableCollection<DragDefinition>
        {
            #region Constructors

            /// <summary>
            /// 内部コンストラクタ (for XAML)
            /// DragDropContainer.DragDefinitions プロパティからのみアクセスできる
            /// </summary>
            internal Collection()
            {
            }

            #endregion
        }

        #endregion
    }
}
