/*
 * Turns its content into a drag source, a drop target, or both, driven by the DragDefinition and
 * DropDefinition items in its two collections. A left press records DragOrigin, and a move past
 * the system drag distance builds a DataObject from every DragDefinition and runs the blocking
 * DoDragDrop while a DragDropAdorner follows the cursor. As a target, DragEnter filters and orders
 * the DropDefinitions once into _dropDefinitions, DragOver and Drop pick the first one whose
 * modifier keys are held, and DroppedFormat and DroppedData expose the current match. The
 * container pushes its DataContext into every definition so their bindings resolve.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;

namespace item.FenriVo.Wpf.Controls
{
    /// <summary>
    /// ドラッグアンドドロップ機能を提供するコンテナ
    /// </summary>
    public class DragDropContainer : ContentControl
    {
        #region Constructors

        /// <summary>
        /// static コンストラクタ
        /// </summary>
        static DragDropContainer()
        {

            // Makes the control look up its default style by its own type rather than
            // ContentControl's, so a theme style keyed to DragDropContainer supplies its template.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DragDropContainer),
                new FrameworkPropertyMetadata(typeof(DragDropContainer)));
        }

        /// <summary>
        /// インスタンス コンストラクタ
        /// </summary>
        public DragDropContainer()
        {

            // The property initializers have already created both collections, so they can be
            // subscribed here; every later add, removal or reset reaches OnDefinitionsChanged.
            this.DragDefinitions.CollectionChanged += this.OnDefinitionsChanged;
            this.DropDefinitions.CollectionChanged += this.OnDefinitionsChanged;
        }

        #endregion


        #region Properties

        /// <summary>
        /// ドラッグ開始位置を表す Point
        /// </summary>
        internal Point? DragOrigin { get; private set; }

        /// <summary>
        /// ドラッグ中にカーソルの横に表示する表示要素
        /// この要素(のVisual )は DragDropAdorner 内に描画される
        /// </summary>
        public object Adorner
        {
            get { return this.GetValue(DragDropContainer.AdornerProperty); }
            set { this.SetValue(DragDropContainer.AdornerProperty, value); }
        }

        /// <summary>
        /// Adorner プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty AdornerProperty = DependencyProperty.Register(
            "Adorner", typeof(object), typeof(DragDropContainer), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// ドラッグ中にカーソルの横に表示する表示要素元となるTemplate
        /// </summary>
        public DataTemplate AdornerTemplate
        {
            get { return (DataTemplate)this.GetValue(DragDropContainer.AdornerTemplateProperty); }
            set { this.SetValue(DragDropContainer.AdornerTemplateProperty, value); }
        }

        /// <summary>
        /// AdornerTemplate プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty AdornerTemplateProperty = DependencyProperty.Register(
            "AdornerTemplate", typeof(DataTemplate), typeof(DragDropContainer), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// ドロップされたデータ
        /// </summary>
        public object DroppedData
        {
            get { return this.GetValue(DragDropContainer.DroppedDataProperty); }
            // The setter is private and goes through the key, so outside code and bindings can
            // only read the drop state.
            private set { this.SetValue(DragDropContainer.DroppedDataPropertyKey, value); }
        }

        /// <summary>
        /// DroppedData プロパティの読み取り専用 DependencyProperty
        /// </summary>
        private static readonly DependencyPropertyKey DroppedDataPropertyKey = DependencyProperty.RegisterReadOnly(
            "DroppedData", typeof(object), typeof(DragDropContainer), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// DroppedData プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty DroppedDataProperty = DragDropContainer.DroppedDataPropertyKey.DependencyProperty;

        /// <summary>
        /// ドロップされたデータの形式
        /// </summary>
        public string DroppedFormat
        {
            get { return (string)this.GetValue(DragDropContainer.DroppedFormatProperty); }
            private set { this.SetValue(DragDropContainer.DroppedFormatPropertyKey, value); }
        }

        /// <summary>
        /// DroppedFormat プロパティの読み取り専用 DependencyProperty
        /// </summary>
        private static readonly DependencyPropertyKey DroppedFormatPropertyKey = DependencyProperty.RegisterReadOnly(
            "DroppedFormat", typeof(string), typeof(DragDropContainer), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// DroppedFormat プロパティの DependencyProperty
        /// </summary>
        public static readonly DependencyProperty DroppedFormatProperty = DragDropContainer.DroppedFormatPropertyKey.DependencyProperty;

        /// <summary>
        /// ドラッグ中かどうか
        /// </summary>
        public bool IsDragging
        {
            // IsDragging and DraggingEffect are changed by this class only during a drag this
            // container starts, and ExecuteDragAndDrop resets both in its finally block.
            get { return (bool)this.GetValue(DragDropContainer.IsDraggingProperty); }
            set { this.SetValue(DragDropContainer.IsDraggingProperty, value); }
        }

        /// <summary>
        /// IsDragging プロパティの DependencyProperty
        /// </summary>
        private static readonly DependencyProperty IsDraggingProperty = DependencyProperty.Register(
            "IsDragging", typeof(bool), typeof(DragDropContainer), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// ドラッグ中のカーソルの形
        /// </summary>
        public DragDropEffects DraggingEffect
        {
            get { return (DragDropEffects)this.GetValue(DragDropContainer.DraggingEffectProperty); }
            set { this.SetValue(DragDropContainer.DraggingEffectProperty, value); }
        }

        /// <summary>
        /// DraggingEffect プロパティの DependencyProperty
        /// </summary>
        private static readonly DependencyProperty DraggingEffectProperty = DependencyProperty.Register(
            "DraggingEffect", typeof(DragDropEffects), typeof(DragDropContainer), new FrameworkPropertyMetadata(DragDropEffects.None));

        /// <summary>
        /// DragDefinition のコレクション
        /// </summary>
        public DragDefinition.Collection DragDefinitions { get; } = new DragDefinition.Collection();

        /// <summary>
        /// DropDefinition のコレクション
        /// </summary>
        public DropDefinition.Collection DropDefinitions { get; } = new DropDefinition.Collection();

        #endregion


        #region Attributes

        /// <summary>
        /// ドラッグ中のマウスの横に表示される表示要素
        /// </summary>
        private DragDropAdorner _adorner;

        /// <summary>
        /// ドロップ状態を調べるための DropDefinition
        /// </summary>
        private List<DropDefinition> _dropDefinitions;

        /// <summary>
        /// ドラッグ開始とみなす水平方向の移動距離
        /// </summary>
        private static readonly double HorizontalDragDistance = SystemParameters.MinimumHorizontalDragDistance;

        /// <summary>
        /// ドラッグ開始とみなす垂直方向の移動距離
        /// </summary>
        private static readonly double VerticalDragDistance = SystemParameters.MinimumVerticalDragDistance;

        #endregion


        #region Override Methodss

        /// <summary>
        /// DependencyProperty の値が変更された際に呼び出される
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {

            // Copying the new DataContext into each definition keeps their bindings, such as a
            // DragDefinition's Parameter, pointing at the same data as the container; items added
            // later get the current value in OnDefinitionsChanged.
            if (e.Property == DataContextProperty)
            {
                // DataContext が変更されたら表示要素の DataContext も変更する

                foreach (var item in this.DragDefinitions)
                {
                    item.DataContext = e.NewValue;
                }

                foreach (var item in this.DropDefinitions)
                {
                    item.DataContext = e.NewValue;
                }
            }

            base.OnPropertyChanged(e);
        }

        /// <summary>
        /// 左ボタンが押された
        /// </summary>
        protected override void OnPreviewMouseDown(MouseButtonEventArgs e)
        {
            // ドラッグ開始位置を記録する
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                // Stored in container coordinates so OnPreviewMouseMove can compare it with
                // positions taken the same way. A press of any button while the left one is down
                // records the origin, and a press without the left button leaves the previous
                // value.
                this.DragOrigin = e.GetPosition(this);
            }

            base.OnPreviewMouseDown(e);
        }

        /// <summary>
        /// 左ボタンが離された
        /// </summary>
        protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
        {
            // Clearing after the release ends the candidate drag, so a later move without a new
            // press cannot start one.
            base.OnPreviewMouseUp(e);

            // ドラッグ開始位置を削除
            this.DragOrigin = null;
        }

        /// <summary>
        /// マウスが移動された
        /// </summary>
        protected override void OnPreviewMouseMove(MouseEventArgs e)
        {
            // ドラッグ操作のチェック
            if (this.DragOrigin.HasValue == false || this.DragDefinitions.Any() == false)
            {

                // DragOrigin が無いか、 DragDefinition が無い場合はドラッグ操作ではない
                return;
            }

            // A move with the left button up after an origin was recorded, for example when the
            // release happened outside the container, is ignored; DragOrigin stays set until the
            // next release, press or drag.
            if (e.LeftButton != MouseButtonState.Pressed)
            {

                // 左ボタンが押されていない場合は、ドラッグ操作ではない
                return;
            }

            var pos = e.GetPosition(this);
            // Subtracting two Points gives a Vector. Example: origin (10, 10) and pointer (13, 17)
            // give (-3, -7); the drag starts if 3 exceeds the horizontal distance or 7 exceeds the
            // vertical one, since either axis alone is enough.
            var diff = this.DragOrigin.Value - pos;

            // ドラッグ開始距離を超えているかを調べる
            if (Math.Abs(diff.X) > DragDropContainer.HorizontalDragDistance ||
                Math.Abs(diff.Y) > DragDropContainer.VerticalDragDistance)
            {

                // ドラッグ処理を実行する
                this.ExecuteDragAndDrop();
            }

            // Handling the preview also marks the paired bubbling MouseMove as handled, so content
            // inside the container sees its moves as handled while a left press is pending, even
            // before the threshold is crossed.
            e.Handled = true;
        }

        /// <summary>
        /// OnQueryContinueDrag よる、ドラッグの継続チェックが完了した時に呼び出される
        /// </summary>
        protected override void OnGiveFeedback(GiveFeedbackEventArgs e)
        {
            // マウスカーソルの形を変更する
            this.DraggingEffect = e.Effects;

            // 位置を更新する
            this._adorner.UpdatePosition();

            base.OnGiveFeedback(e);
        }

        /// <summary>
        /// ドラッグしたコントロールがドロップのターゲット上に来た
        /// </summary>
        protected override void OnDragEnter(DragEventArgs e)
        {
            // A definition is kept only if the source allows every bit of its Action, its
            // DataFormat is among these formats by exact string, and its command accepts the data.
            // Action Copy|Move against AllowedEffects Copy gives Copy, not Copy|Move, so it is
            // dropped, while Action None always passes that test. Sorting by Modifiers descending
            // puts higher key-state values first, so GetDefinition prefers ControlKey (8) over
            // None (0).
            var formats = e.Data.GetFormats();

            // 条件に合致する DropDefinition を調べる
            this._dropDefinitions = this.DropDefinitions
                .Where(x =>
                    ((e.AllowedEffects & x.Action) == x.Action) &&
                     formats.Contains(x.DataFormat) &&
                     x.CanExecute(e.Data, this))
                .OrderByDescending(x => x.Modifiers)
                .ToList();

            // DragEnter needs Effects and the drop state set just as DragOver does, so the same
            // logic runs at once instead of waiting for the first DragOver.
            this.OnDragOver(e);
        }

        /// <summary>
        /// ドラッグしたコントロールがドロップのターゲットから離れた
        /// </summary>
        protected override void OnDragLeave(DragEventArgs e)
        {
            // ドロップ状態をクリアする
            this._dropDefinitions = null;
            // Discarding the filtered list means DragOver or Drop events that arrive without a new
            // DragEnter find no definition.
            this.DroppedFormat = null;
            this.DroppedData = null;

            e.Handled = true;
        }

        /// <summary>
        /// ドラッグしたコントロールがドロップのターゲット上を移動している
        /// </summary>
        protected override void OnDragOver(DragEventArgs e)
        {
            // Re-evaluated on each move because the choice depends on the keys held now; pressing
            // or releasing Ctrl mid-drag can switch the chosen definition and its effect.
            var definition = this.GetDefinition(e);
            if (definition != null)
            {
                // ドロップ状態を更新する
                this.DroppedFormat = definition.DataFormat;
                // The data is read in the matched definition's format, so bindings on DroppedData
                // see what would be dropped before the drop happens.
                this.DroppedData = e.Data.GetData(definition.DataFormat);

                // Reporting the definition's Action tells the source which effect to show for this
                // target.
                e.Effects = definition.Action;
            }
            else
            {
                // ドロップ状態をクリアする
                this.DroppedFormat = null;
                this.DroppedData = null;

                // None tells the source that dropping here is not possible.
                e.Effects = DragDropEffects.None;
            }

            // Handling the event keeps ancestor drop targets' ordinary DragOver handlers from
            // overriding the Effects set here.
            e.Handled = true;
        }

        /// <summary>
        /// ドラッグしたアイテムがドロップされた時に発生する
        /// </summary>
        protected override void OnDrop(DragEventArgs e)
        {
            // Drop uses the same key-state lookup as DragOver, so the definition run is the one
            // matching the keys held at release; Execute asks the command once more before running
            // it.
            var definition = this.GetDefinition(e);
            if (definition != null)
            {
                // ドロップされたコマンドを実行する
                definition.Execute(e.Data, this);
            }

            // ドロップ状態をクリアする
            this._dropDefinitions = null;
            // State is cleared whether or not a definition matched, so the next drag builds its
            // list again in DragEnter.
            this.DroppedFormat = null;
            this.DroppedData = null;

            e.Handled = true;
        }

        #endregion


        #region Private Methods

        /// <summary>
        /// DragDefinition / DropDefinition のコレクションが変更された
        /// </summary>
        private void OnDefinitionsChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // 追加された定義の DataContext を設定する
            if (e.NewItems != null)
            {
                // Both collections feed this handler, so items are cast to the shared base type;
                // NewItems is null for a removal or reset, and then only AllowDrop is recomputed.
                foreach (var item in e.NewItems.Cast<DragDropDefinition>())
                {
                    // Added items take the container's current DataContext; OnPropertyChanged
                    // handles later DataContext changes.
                    item.DataContext = this.DataContext;
                }
            }

            // DropDefinition がある場合のみドロップを受け付ける
            this.AllowDrop = this.DropDefinitions.Any();
        }

        /// <summary>
        /// ドラッグ中のマウスの描画要素を生成する
        /// </summary>
        private void CreateDragDropAdorner()
        {
            // The template is resolved first so DragDropAdorner receives both the content object
            // and how to render it; either may be null.
            var template = this.GetAdornerTemplate();

            this._adorner = new DragDropAdorner(this, this.Adorner, template);
            // Clearing the origin means that once DoDragDrop returns, further moves with the
            // button still down do not start another drag until a new press is recorded.
            this.DragOrigin = null;
        }

        /// <summary>
        /// ドラッグ中のマウスの描画要素をクリアする
        /// </summary>
        private void ClearDragDropAdorner()
        {
            // The null check lets this run from the finally block even when adorner creation
            // failed.
            if (this._adorner != null)
            {
                this._adorner.RemoveContent();
                // Dropping the reference leaves _adorner null between drags.
                this._adorner = null;
            }
        }

        /// <summary>
        /// ドラッグ中のマウスの描画要素元なる DataTemplate を取得する
        /// AdornerTemplate プロパティがあればそちらから、さもなくば Resource から検索する
        /// </summary>
        private DataTemplate GetAdornerTemplate()
        {
            DataTemplate template = null;

            // Without Adorner content there is nothing to render, so no template is sought even if
            // AdornerTemplate is set.
            if (this.Adorner != null)
            {
                // AdornerTemplate プロパティがあればそちらから
                template = this.AdornerTemplate ??
                    // さもなくば Resource から検索する
                    this.TryFindResource(this.Adorner.GetType()) as DataTemplate;
            }

            // The resource lookup uses the content's runtime Type object as the key; a missing
            // resource, or one that is not a DataTemplate, yields null.
            return template;
        }

        /// <summary>
        /// DragDefinition の設定でドラッグ操作を実行する
        /// </summary>
        private void ExecuteDragAndDrop()
        {
            // DoDragDrop inside StartDragDropOperation blocks until the drag ends, so the finally
            // block runs only after the drop or cancel; an exception from adorner creation or the
            // drag is absorbed by the empty catch, and the cleanup still runs.
            try
            {
                // Set before the adorner is created so anything bound to IsDragging is true for
                // the whole blocking call.
                this.IsDragging = true;

                // マウスカーソルの横に付ける描画要素を生成する
                this.CreateDragDropAdorner();

                // ドラッグ操作を開始する
                this.StartDragDropOperation();
            }
            catch
            {
            }
            finally
            {
                // マウスカーソルの横に付けていた描画要素を削除する
                this.ClearDragDropAdorner();

                this.IsDragging = false;
                // Resetting to None undoes the last value OnGiveFeedback copied from the drag
                // feedback.
                this.DraggingEffect = DragDropEffects.None;
            }
        }

        /// <summary>
        /// ドラッグ操作を開始する
        /// </summary>
        private void StartDragDropOperation()
        {
            // One DataObject carries every DragDefinition's data, each under its own format, so a
            // target can pick whichever format it accepts.
            var dragData = new DataObject();
            var effects = DragDropEffects.None;

            foreach (var item in this.DragDefinitions)
            {
                // Parameter プロパティをバインディングして結果を取得する
                this.UpdateParameterBinding(item);

                // DragDefinition で指定されたデータをドラッグ対象に埋め込む
                dragData.SetData(item.DataFormat, item.Parameter);
                // Allowed effects start at None and gather each definition's Action by bitwise OR,
                // so definitions with Copy and with Move give Copy|Move.
                effects |= item.Action;
            }

            // ドラッグ＆ドロップ操作を実行。操作中はブロック
            DragDrop.DoDragDrop(this, dragData, effects);
        }

        /// <summary>
        /// Parameter プロパティをバインディングして結果を取得する
        /// </summary>
        private void UpdateParameterBinding(DragDefinition target)
        {

            // Only a Parameter set through a binding has an expression; a plain value is used as
            // it stands.
            var expression = BindingOperations.GetBindingExpression(target, DragDefinition.ParameterProperty);
            if (expression != null)
            {
                // UpdateTarget re-reads the binding source, so the captured value is the source's
                // state at drag start rather than whatever the binding last delivered.
                expression.UpdateTarget();
            }
        }

        /// <summary>
        /// DropDefinition を取得する
        /// </summary>
        private DropDefinition GetDefinition(DragEventArgs e)
        {
            // _dropDefinitions is null before DragEnter, after DragLeave and after Drop, and then
            // no definition is returned.
            var definitions = this._dropDefinitions;
            if (definitions == null)
            {
                return null;
            }

            // The first definition whose Modifiers bits are all present in KeyStates wins, in the
            // order set by OnDragEnter. With Ctrl and the left button held (KeyStates 9),
            // ControlKey (8) passes since 9 & 8 is 8, and Modifiers None (0) matches every state.
            return definitions.FirstOrDefault(x => (e.KeyStates & x.Modifiers) == x.Modifiers);
        }

        #endregion
    }
}
