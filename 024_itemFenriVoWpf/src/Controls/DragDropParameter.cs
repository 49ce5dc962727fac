namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// ドロップ操作で Command に渡すデータ
    /// </summary>
    public class DragDropParameter
    {

        #region Properties

        /// <summary>
        /// ドラッグ元のコントロールの DataContext
        /// </summary>
        public object Source { get; private set; }

        /// <summary>
        /// ドロップ先のコントロールの DataContext
        /// </summary>
        public object Target { get; private set; }

        #endregion


        #region Constructors

        /// <summary>
        /// インスタンス コンストラクタ
        /// </summary>
        internal DragDropParameter(object source, object target)
        {
            // Source receives the data read from the drop's IDataObject, and Target receives the
            // drop container's DataContext.
            this.Source = source;
            this.Target = target;
        }

        #endregion
    }
}
