namespace item.FenriVo.Wpf
{
    /// <summary>
    /// Shows a translated message with the given buttons: OK and Yes accept, No and Cancel cancel.
    /// </summary>
    public static class Message
    {
        public static MessageResult Show(string textKey, string titleKey, MessageButton buttons = MessageButton.OK, bool isWarning = false)
        {
            var message = new ErrorMessage(titleKey, textKey)
            {
                Icon = isWarning ? MessageIcon.Warning : MessageIcon.Information,
                AcceptKey = buttons == MessageButton.YesNo ? "Button_Yes" : "Button_OK",
                RetryKey = buttons == MessageButton.YesNo ? "Button_No" : "Button_Cancel",
                HasRetryButton = buttons != MessageButton.OK,
            };

            var result = message.RunOnce();
            return result == MessageResult.Retry ? MessageResult.Cancel : result;
        }
    }
}
