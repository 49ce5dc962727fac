using System.Collections.Generic;
using System.Linq;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Translation;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    /// <summary>
    /// Stellt das Dialogmodel für den Fehlerfall dar wenn der Controller gesperrt ist.
    /// </summary>
    public class ControllerLockedDialog : DialogModel
    {
        /// <summary>
        /// Erstellt das Dialogmodel für den Fehlerfall dar wenn der Controller gesperrt ist.
        /// und weist die aufgetretenden Fehler zu.
        /// </summary>
        /// <param name="status">Model für MCS-Statuswort</param>
        public ControllerLockedDialog(UIntData status)
        {
            Title = new TranslatedString("Title_Information");
            Errors = CreateErrorsMessages(status).ToList();
        }
        
        /// <summary>
        /// Fehler die aufgetreten sind.
        /// </summary>
        public IList<string> Errors { get; private set; }

        /// <summary>
        /// Erstellt die Fehlermeldungen.
        /// </summary>
        /// <param name="status">Das Model fürs Statswort.</param>
        /// <returns>IEnumerragle der Fehlermeldungen.</returns>
        private IEnumerable<string> CreateErrorsMessages(UIntData status)
        {
            // Only status bits 16 through 26 inclusive are checked; lower and higher bits produce
            // no message. Values must hold at least 27 entries.
            for (int i = 16; i <= 26; i++)
            {
                if (status.Values[i])
                {
                    // The key carries the bit number. Example: bit 18 set gives
                    // "Error_ControllerLocked_18". No set bit gives an empty list.
                    yield return TranslationEngine.Engine.TranslateString("Error_ControllerLocked_" + i);
                }
            }
        }
    }
}
