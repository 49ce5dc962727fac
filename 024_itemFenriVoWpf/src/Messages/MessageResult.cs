namespace item.FenriVo.Wpf
{
    /// <summary>
    /// The button a message was closed with; None when it was dismissed.
    /// </summary>
    public enum MessageResult
    {
        None,
        Accept,
        Retry,
        Cancel,
    }
}
