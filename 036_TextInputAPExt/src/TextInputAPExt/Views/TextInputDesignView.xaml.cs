using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

namespace TextInputAPExt.Views
{
    /// <summary>
    /// Interaction logic for TextInputDesignView.xaml
    /// </summary>
    public class TextInputDesignView : UserControl, IComponentConnector
    {
        private bool _contentLoaded;

        public TextInputDesignView()
        {
            InitializeComponent();
        }
        [System.Diagnostics.DebuggerNonUserCode()]
        [System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent()
        {
            if (_contentLoaded)
                return;
            _contentLoaded = true;
            global::System.Uri resourceLocater = new global::System.Uri("/TextInputAPExt.vs;component/views/textinputdesignview.xaml", global::System.UriKind.Relative);
            global::System.Windows.Application.LoadComponent(this, resourceLocater);
        }
        [System.Diagnostics.DebuggerNonUserCode()]
        [System.CodeDom.Compiler.GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        void IComponentConnector.Connect(int connectionId, object target)
        {
            _contentLoaded = true;
        }
    }
}
