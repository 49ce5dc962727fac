using System.Collections.Generic;
using System.Linq;
using item.ControllerCore;
using item.FenriVo.Translation;
using TriniDat.AFW.Shared;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    /// <summary>
    /// Dialog für die Anzeige des Fehlerspeichers.
    /// </summary>
    public class ErrorBufferDialog : DialogModel<ErrorBufferDialog.ErrorBufferModel>
    {
        /// <summary>
        /// Erstellt einen neuen Dialog für die Anzeige des Fehlerspeichers.
        /// </summary>
        /// <param name="dump">Fehlerdump des Controllers.</param>
        public ErrorBufferDialog(ErrorDump dump)
            : base(new ErrorBufferModel(dump))
        {
            Title = new TranslatedString("Title_ErrorBuffer");
        }

        /// <summary>
        /// Modelldaten für den Fehlerspeicher.
        /// </summary>
        public class ErrorBufferModel
        {
            /// <summary>
            /// Liste der Fehler.
            /// </summary>
            public List<ErrorModel> Errors { get; private set; }

            /// <summary>
            /// Liste der Warnungen.
            /// </summary>
            public List<ErrorModel> Warnings { get; private set; }

            /// <summary>
            /// Erstellt einen neuen Fehlerspeicher aus den übergebenen Controllerdaten.
            /// </summary>
            /// <param name="dump">Fehlerdump des Controllers.</param>
            public ErrorBufferModel(ErrorDump dump)
            {
                // dump must not be null. The entries keep the dump's order, and an empty dump
                // gives empty lists.
                Errors = dump.Errors.Select(x => new ErrorModel(x)).ToList();
                Warnings = dump.Warnings.Select(x => new ErrorModel(x)).ToList();
            }
        }

        /// <summary>
        /// Gemeinsame Modelldaten für Fehler und Warnungen.
        /// </summary>
        public class ErrorModel
        {
            /// <summary>
            /// Zählindex.
            /// </summary>
            public int Index { get; private set; }

            /// <summary>
            /// Der Zeitpunkt zu dem der Fehler in der Form DD.MM.YY  HH:MM:SS auftrat.
            /// </summary>
            public string Time { get; private set; }

            /// <summary>
            /// Die Fehlernummer.
            /// </summary>
            public string Code { get; private set; }

            /// <summary>
            /// Die Fehlermeldung.
            /// </summary>
            public string Msg { get; private set; }

            /// <summary>
            /// Enthält die der Fehlerklase zugehörigen Fehlerroutine (noch nicht aufgelöst!)
            /// </summary>
            public uint ErrorValue { get; private set; }
            
            /// <summary>
            /// Der Zeitpunkt zu dem der Fehler auftrat.
            /// </summary>
            public System.DateTime TimeValue { get; private set; }
            
            /// <summary>
            /// Fehlerkonstante.
            /// </summary>
            public uint Const { get; private set; }

            /// <summary>
            /// Info.
            /// </summary>
            public uint Info { get; private set; }

            /// <summary>
            /// Info2.
            /// </summary>
            public uint Info2 { get; private set; }
            
            /// <summary>
            /// Erstellt einen neuen Fehlerspeichereintrag aus dem übergebenen Fehlereintrag.
            /// </summary>
            /// <param name="error">Der Fehlereintrag.</param>
            public ErrorModel(ErrorDescription error)
            {
                // The controller index starts at 0, the display starts at 1: entry 0 is shown as
                // 1.
                Index = error.Index + 1;
                Time = error.Time;
                Code = error.Code;
                Msg = error.Msg;
                ErrorValue = error.ErrorValue;
                TimeValue = error.TimeValue;
                Const = error.Const;
                Info = error.Info;
                Info2 = error.Info2;
            }

            /// <summary>
            /// Erstellt einen neuen Fehlerspeichereintrag aus der übergebenen Warnung.
            /// </summary>
            /// <param name="warning">Die Warnung.</param>
            public ErrorModel(WarningDescription warning)
            {
                Index = warning.Index + 1;
                Time = warning.Time;
                Code = warning.Code;
                Msg = warning.Msg;
                ErrorValue = warning.ErrorValue;
                TimeValue = warning.TimeValue;
                Const = warning.Const;
                Info = warning.Info;
                Info2 = warning.Info2;
            }
        }
    }
}
