using System.Windows.Input;
using item.FenriVo.Translation;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    /// <summary>
    /// Zeigt den Dialog beim Öffnen eines Projektes an.
    /// </summary>
    public class SaveProjectDialog : DialogModel
    {
        /// <summary>
        /// Mögliche Ergebnisse des Dialogs.
        /// </summary>
        public enum DialogResult
        {
            /// <summary>
            /// Cancel is the first member and so the default: closing without one of the three
            /// commands reports Cancel.
            /// </summary>
            Cancel,
            Save,
            SaveFile,
            DoNotSave
        }

        /// <summary>
        /// Verwendetes Command für die Antwort "Ja".
        /// </summary>
        public ICommand SaveCommand { get; } = new RoutedCommand();
        /// <summary>
        /// Verwendetes Command für die Antwort "Datei speichern".
        /// </summary>
        public ICommand SaveFileCommand { get; } = new RoutedCommand();

        /// <summary>
        /// Verwendetes Command für die Antwort "Nein".
        /// </summary>
        public ICommand DoNotSaveCommand { get; } = new RoutedCommand();

        /// <summary>
        /// Die derzeitige Antwort.
        /// </summary>
        public DialogResult Result { get; private set; }

        /// <summary>
        /// Erstellt einen neuen Dialog zur Rückfrage ob das Projekt
        /// gespeichert werden soll.
        /// </summary>
        public SaveProjectDialog()
        {
            Title = new TranslatedString("Title_SaveProject");
        }

        /// <summary>
        /// Zeigt den Dialog an und wartet anschließend auf das Ergebnis der Rückfrage.
        /// </summary>
        /// <returns>Der Status der Rückfrage.</returns>
        public new DialogResult RunOnce()
        {
            base.RunOnce();
            // Ergebnis des Dialogs übermitteln
            return Result;
        }

        /// <summary>
        /// Initialisiert die Handler für die Commands.
        /// </summary>
        protected override void InitializeCommandBindings()
        {
            CommandHandler.Register(SaveCommand, Save);
            CommandHandler.Register(SaveFileCommand, SaveFile);
            CommandHandler.Register(DoNotSaveCommand, DoNotSave);
        }

        /// <summary>
        /// Antwort "Projekt am Controller und am PC speichern" gewählt.
        /// </summary>
        protected void Save()
        {
            // Result is set before the close request, so it is in place when RunOnce returns.
            Result = DialogResult.Save;
            OnCloseRequested();
        }

        /// <summary>
        /// Antwort "Datei speichern" gewählt.
        /// </summary>
        protected void SaveFile()
        {
            Result = DialogResult.SaveFile;
            OnCloseRequested();
        }

        /// <summary>
        /// Antwort "Projekt nicht speichern" gewählt.
        /// </summary>
        protected void DoNotSave()
        {
            Result = DialogResult.DoNotSave;
            OnCloseRequested();
        }
    }
}
