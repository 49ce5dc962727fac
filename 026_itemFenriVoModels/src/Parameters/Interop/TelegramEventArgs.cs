/*
 * Carries a read telegram and a send telegram together as event data; both are set in the
 * constructor, and code outside the class cannot replace them.
 */
namespace item.FenriVo.Models.Parameters.Interop
{
    public class TelegramEventArgs : System.EventArgs
    {
        public TelegramEventArgs(Telegram readTelegram, Telegram sendTelegram)
        {
            ReadTelegram = readTelegram;
            SendTelegram = sendTelegram;
        }

        public Telegram ReadTelegram { get; private set; }
        public Telegram SendTelegram { get; private set; }
    }
}
