using System.Windows;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// Drag or Drop 定義の基礎クラス
    /// </summary>
    public abstract class DragDropDefinition : FrameworkContentElement
    {
        #region Constructors

        /// <summary>
        /// インスタンス コンストラクタ
        /// </summary>
        protected DragDropDefinition()
        {
        }

        #endregion


        #region Constants

        /// <summary>
        /// Action プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty ActionsProperty = DependencyProperty.Register(
            "Action", typeof(DragDropEffects), typeof(DragDropDefinition), new FrameworkPropertyMetadata(DragDropEffects.None));

        /// <summary>
        /// DataFormat プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty DataFormatProperty = DependencyProperty.Register(
            "DataFormat", typeof(string), typeof(DragDropDefinition), new FrameworkPropertyMetadata("Unknown"));

        #endregion


        #region Properties

        /// <summary>
        /// 実行するドラッグ＆ドロップの種類
        /// </summary>
        public DragDropEffects Action
        {
            // The registered name is "Action" while the field is ActionsProperty, so XAML and
            // bindings use "Action". With the default None, a drop definition passes the effects
            // filter but sets the effect to None, so no drop is accepted.
            get { return (DragDropEffects)this.GetValue(DragDropDefinition.ActionsProperty); }
            set { this.SetValue(DragDropDefinition.ActionsProperty, value); }
        }

        /// <summary>
        /// 渡すデータの書式
        /// 既存の System.Document.DataFormats は DataFormat という名前だが、
        /// DragDef では DataFormat という名前は Property 面倒なので許す
        /// </summary>
        public string DataFormat
        {
            // Defaults to "Unknown". A drag definition stores its data under this name, and a drop
            // definition is considered only if the drag offers this exact format.
            get { return (string)this.GetValue(DragDropDefinition.DataFormatProperty); }
            set { this.SetValue(DragDropDefinition.DataFormatProperty, value); }
        }

        #endregion
    }
}
