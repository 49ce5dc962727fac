/*
 * Describes one drop a DragDropContainer accepts: the DataFormat and Action it needs from the
 * drag, the modifier keys that must be held, and the command to run. The container calls
 * CanExecute for each definition when a drag enters and Execute on drop. Both build a
 * DragDropParameter pairing the dragged data, read in this definition's DataFormat, with the
 * container's DataContext. Execute asks the command again before running it.
 */
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// ドロップしてきたデータに対してどのようなコマンドを実行し、
    /// さらにドロップ時にどのようなドラッグ＆ドロップ修飾子が必要
    /// かの情報を格納するクラス
    /// </summary>
    /// <remarks>
    /// システムのエクスプローラーなどを介さずに、同一プロセス上で
    /// ドラッグ＆ドロップを実行する場合で、さらにドラッグしてきた
    /// 対象がドロップ時になんであるかを表している場合は、Command
    /// プロパティから直接 execute を行ってもいいが、下記が満たされ
    /// ない場合は CommandParameter に渡される値はドロップ対象先に
    /// なる。
    /// ・ドラッグ→ドロップ対象であることが保証されているか
    /// ・Command プロパティに渡される値はドロップ対象であってほしい
    /// </remarks>
    public class DropDefinition : DragDropDefinition
    {
        #region Constructors

        /// <summary>
        /// インスタンス コンストラクタ
        /// </summary>
        public DropDefinition()
        {
        }

        #endregion


        #region Constants

        /// <summary>
        /// Command プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(
            "Command", typeof(ICommand), typeof(DropDefinition));

        /// <summary>
        /// Modifiers プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty ModifiersProperty = DependencyProperty.Register(
            "Modifiers", typeof(DragDropKeyStates), typeof(DropDefinition));

        #endregion


        #region Properties

        /// <summary>
        /// 何らかのドラッグ＆ドロップイベントが発生したときに実行するコマンド
        /// </summary>
        public ICommand Command
        {
            // Command has no default value, so it reads null until it is set or bound.
            get { return (ICommand)this.GetValue(DropDefinition.CommandProperty); }
            set { this.SetValue(DropDefinition.CommandProperty, value); }
        }

        /// <summary>
        /// ドロップしてきたときのキーコードを変更するビットフィールド
        /// </summary>
        public DragDropKeyStates Modifiers
        {
            // Registered without metadata, Modifiers defaults to DragDropKeyStates.None (0), which
            // the container's key test treats as matching any keys held.
            get { return (DragDropKeyStates)this.GetValue(DropDefinition.ModifiersProperty); }
            set { this.SetValue(DropDefinition.ModifiersProperty, value); }
        }

        #endregion


        #region Private Methods

        /// <summary>
        /// コマンドに渡すパラメーターを取得する
        /// </summary>
        private DragDropParameter GetParameter(IDataObject source, DragDropContainer target)
        {

            // Reads the drag data in this definition's format, which the container has already
            // checked is offered.
            var data = source.GetData(this.DataFormat);
            // Source is the dragged data and Target is the container's DataContext, so the command
            // sees both ends of the drop.
            return new DragDropParameter(data, target.DataContext);
        }

        #endregion


        #region Internal Methods

        /// <summary>
        /// ドロップ可能かを調べて取得する
        /// </summary>
        internal bool CanExecute(IDataObject source, DragDropContainer target)
        {

            var parameter = this.GetParameter(source, target);
            // Both the parameter and the container are passed to the command's CanExecute.
            return this.Command.CanExecute(parameter, target);
        }

        /// <summary>
        /// コマンドを実行する
        /// </summary>
        internal void Execute(IDataObject source, DragDropContainer target)
        {

            var parameter = this.GetParameter(source, target);
            // Asking again at drop time lets the command refuse even if it accepted when the drag
            // entered, since the data or the DataContext may have changed since then.
            if (this.Command.CanExecute(parameter, target))
            {
                this.Command.Execute(parameter, target);
            }
        }

        #endregion


        #region Specialized

        /// <summary>
        /// DropDefinition のコレクションを格納するクラス
        /// </summary>
        public class Collection : ObservableCollection<DropDefinition>
        {
            #region Constructors

            /// <summary>
            /// 内部コンストラクタ (for XAML)
            /// DragDropContainer.DropDefinitions プロパティからのみアクセスできる
            /// </summary>
            internal Collection()
            {
            }

            #endregion
        }

        #endregion
    }
}
