using System.Windows.Input;
using item.FenriVo.Translation;
using item.FenriVo.Wpf.ViewModels;

namespace item.FenriVo.Wpf
{
    /// <summary>
    /// A message dialog with a title, a text and an accept button, optionally a retry button; the
    /// keys are translated, the result tells which button closed it.
    /// </summary>
    public class ErrorMessage : DialogModel
    {
        public ErrorMessage(string titleKey, string textKey)
            : this(titleKey, new TranslatedString(textKey), null)
        {
        }

        private ErrorMessage(string titleKey, TranslatedString text, string rawText)
        {
            Title = new TranslatedString(titleKey);
            _text = text;
            _rawText = rawText;
            Icon = MessageIcon.Information;
            AcceptKey = "Button_OK";
            RetryKey = "Button_Cancel";
            CommandHandler.Register(AcceptCommand, () => Close(MessageResult.Accept));
            CommandHandler.Register(RetryCommand, () => Close(MessageResult.Retry));
        }

        private readonly TranslatedString _text;
        private readonly string _rawText;

        public string Text => _rawText ?? _text.Text;

        public MessageIcon Icon { get; set; }

        public string AcceptKey { get; set; }

        public string RetryKey { get; set; }

        public bool HasRetryButton { get; set; }

        public TranslatedString AcceptText => new TranslatedString(AcceptKey);

        public TranslatedString RetryText => new TranslatedString(RetryKey);

        public ICommand AcceptCommand { get; } = new RoutedCommand();

        public ICommand RetryCommand { get; } = new RoutedCommand();

        public new MessageResult Result { get; private set; }

        /// <summary>
        /// Shows the message; closing it without a button gives None.
        /// </summary>
        public new MessageResult RunOnce()
        {
            Result = MessageResult.None;
            base.RunOnce();
            return Result;
        }

        /// <summary>
        /// Shows a text that is already translated (or needs none) under a translated title.
        /// </summary>
        public static MessageResult ShowRaw(string titleKey, string text)
        {
            return new ErrorMessage(titleKey, null, text).RunOnce();
        }

        private void Close(MessageResult result)
        {
            Result = result;
            OnCloseRequested();
        }
    }
}
