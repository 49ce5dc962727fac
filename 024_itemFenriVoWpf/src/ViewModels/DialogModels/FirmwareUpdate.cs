using item.FenriVo.Models.Dashboard;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using System.Linq.Expressions;
using System.Windows.Threading;
using TriniDat.AFW.Wpf;

namespace item.FenriVo.Wpf.ViewModels.DialogModels
{
    public class FirmwareUpdate : DialogModel
    {
        #region Private Felder

        private int _totalRecords;
        private int _processedRecords;
        private bool _isFlashing;
        private DispatcherTimer _progressTimer;
        private readonly IServiceInterface _service;

        #endregion

        #region Properties

        /// <summary>
        /// Die gesamte Anzahl der Flash-Records
        /// </summary>
        public int TotalRecords
        {
            get { return _totalRecords; }
            private set { _totalRecords = value; OnPropertyChanged(() => TotalRecords); }
        }

        /// <summary>
        /// Die Anzahl der bereits bearbeiteten Flash-Records
        /// </summary>
        public int ProcessedRecords
        {
            get { return _processedRecords; }
            private set { _processedRecords = value; OnPropertyChanged(() => ProcessedRecords); }
        }

        /// <summary>
        /// Prüft ob die Firmware geflasht wird?
        /// </summary>
        public bool IsFlashing
        {
            get { return _isFlashing; }
            private set { _isFlashing = value; OnPropertyChanged(() => IsFlashing); }
        }

        /// <summary>
        /// Zu ladende Datei
        /// </summary>
        public string FileName { get; set; }

        /// <summary>
        /// Prüft ob die Firmware-Aktualisierung abgebrochen wurde.
        /// </summary>
        public bool IsCancelled { get; private set; }

        /// <summary>
        /// Erhält das Ergebnis des Updates nach Abschluss.
        /// </summary>
        public int UpdateResult { get; private set; }

        #endregion

        /// <summary>
        /// Erstellt einen neuen Dialog zum aktualiseren der Firmware im Controller.
        /// </summary>
        /// <param name="service">Die Dienstschnittstelle</param>
        public FirmwareUpdate(IServiceInterface service)
        {
            Title = new TranslatedString("Title_LoadFirmware");
            _service = service;
        }

        /// <summary>
        /// Zeigt den Dialog an und startet das aktualisieren der Firmware im Controller.
        /// </summary>
        public new int Run()
        {
            // StartUpdate is async void: it runs up to its first await and starts the timer, then
            // returns so the dialog can be shown.
            StartUpdate();
            base.Run();
            // UpdateResult stays -1 if the update has not completed when base.Run returns.
            return UpdateResult;
        }

        /// <summary>
        /// Zeigt den Dialog an und startet das aktualisieren der Firmware im Controller.
        /// </summary>
        public new int RunOnce()
        {
            StartUpdate();
            base.RunOnce();
            return UpdateResult;
        }

        #region Methoden

        private async void StartUpdate()
        {
            // Fixed maximum for the progress bar; each tick overwrites ProcessedRecords with the
            // reported count.
            TotalRecords = 12500;
            ProcessedRecords = 0;
            IsFlashing = false;
            IsCancelled = false;
            UpdateResult = -1;

            StartProgressTimer();

            try
            {
                // The timer is stopped in finally even if the service throws; UpdateResult then
                // stays -1 and the dialog is still confirmed.
                UpdateResult = await _service.StartFirmwareUpdate(FileName);
            }
            catch (System.Exception)
            {
                UpdateResult = -1;
            }
            finally
            {
                StopProgressTimer();
            }

            OnDialogConfirmed();
        }

        private void CancelUpdate()
        {
            IsCancelled = true;
            StopProgressTimer();
            _service.CancelFirmwareUpdate();
        }

        #region Progress Timer

        private void StartProgressTimer()
        {
            // With a DispatcherTimer the ticks run on the UI thread, so the bound properties can
            // be set directly.
            _progressTimer = new DispatcherTimer(DispatcherPriority.Background);
            _progressTimer.Interval = System.TimeSpan.FromMilliseconds(500);
            _progressTimer.Tick += ProgressTimerTick;
            _progressTimer.IsEnabled = true;
        }

        private void StopProgressTimer()
        {
            if (_progressTimer != null)
            {
                _progressTimer.IsEnabled = false;
            }
        }

        /// <summary>
        /// Wird aufgerufen wenn der Fortschritt im Dialog aktualisiert werden soll.
        /// </summary>
        private void ProgressTimerTick(object sender, System.EventArgs e)
        {
            // -1 marks the flashing phase: the bar is filled and IsFlashing set once. 0 and other
            // negative values leave the display unchanged.
            int progress = _service.GetFirmwareUpdateProgress();

            if (progress == -1 && !IsFlashing)
            {
                ProcessedRecords = TotalRecords;
                IsFlashing = true;
            }
            else if (progress > 0)
            {
                ProcessedRecords = progress;
            }
        }
        #endregion

        #endregion

        protected override void OnDialogClosed()
        {
            // Any close other than Yes, including a close while the update still runs, cancels it.
            if (Result != DialogResult.Yes)
            {
                CancelUpdate();
            }
        }
    }
}
