/*
 * Presents drive parameters for a fieldbus interface page and writes the user's choices back to
 * the drive model and service. Change events from the model's parameters arrive in handlers that
 * refresh the unit selections, the control and status word bits, the interface selection and the
 * device name. The overridden OnPropertyChanged carries view-model changes the other way, and both
 * directions run inside ExclusiveRefreshLock.LockExecute keyed on the same object. Telegram slot
 * mappings are fetched when SelectedTelegram changes, rebuilt on service events, and each slot
 * edit is sent back through EditTelegramStructure. A 100 ms DispatcherTimer polls the service only
 * while the page is active and the connection status is 1.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;

using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;
using TriniDat.AFW.Wpf.Internal;

using item.ControllerCore;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.Parameters.Interop;
using item.FenriVo.Services;
using item.FenriVo.Translation;
namespace item.FenriVo.Wpf.ViewModels.FunctionalAreas.ParameterPages.Interop
{
	/// <summary>
	/// View model for the Profibus parameter page.
	/// </summary>
	public class Profibus : FunctionalPage
	{
		#region Nested Classes

		/// <summary>
		/// View model for an entry in the bitfield of the control
		/// and status word of the PROFIBUS interface.
		/// </summary>
		public class ControlWordItem : ViewModel
		{
			#region Private Fields

			/// <summary>
			/// Raw bit value as stored; the IsActive getter applies the inversion on the way out.
			/// </summary>
			private bool _isActive;

			#endregion Private Fields

			#region Public Properties

			/// <summary>
			/// Bit index of the item in the bit field.
			/// </summary>
			public int Index { get; private set; }

			/// <summary>
			/// Name of the item.
			/// </summary>
			public string Text { get; private set; }

			/// <summary>
			/// Name of the item.
			/// </summary>
			public TranslatedString Name { get; private set; }

			/// <summary>
			/// Whether the value of the item is inverted.
			/// </summary>
			public bool IsInverted { get; set; }

			/// <summary>
			/// Whether the value of the item indicates a warning.
			/// </summary>
			public bool IsWarning { get; set; }

			/// <summary>
			/// Whether the value of the item indicates an error.
			/// </summary>
			public bool IsError { get; set; }

			/// <summary>
			/// Whether the bit is set.
			/// </summary>
			public bool IsActive
			{
				// XOR with IsInverted: a raw true on an inverted item reads false, and a raw false
				// reads true, so active-low bits show their logical state.
				get { return _isActive ^ IsInverted; }
				set
				{
					// Stores the raw bit, not the displayed one: assigning true to an inverted
					// item makes the getter return false.
					_isActive = value;
					OnPropertyChanged(() => IsActive);
				}
			}

			#endregion Public Properties

			#region Public Constructors

			/// <summary>
			/// Initialize an instance of the ControlWordItem class.
			/// </summary>
			/// <param name="index">Bit index.</param>
			/// <param name="name">Property display name.</param>
			public ControlWordItem(int index, TranslatedString name)
			{
				// Only Name is set here; Text stays null, so each item carries either a translated
				// Name or a plain Text, never both.
				Index = index;
				Name = name;
			}
			/// <summary>
			/// Initialize an instance of the ControlWordItem class.
			/// </summary>
			/// <param name="index">Bit index.</param>
			/// <param name="text">Property display name.</param>
			public ControlWordItem(int index, string text)
			{
				// Used for bits without a translated label, such as "Bit 4"; Name stays null.
				Index = index;
				Text = text;
			}

			#endregion Public Constructors

		}

		/// <summary>
		/// View model for a data slot within a <see cref="TelegramStructure" />.
		/// </summary>
		public class TelegramDataSlotViewModel : ViewModel<TelegramDataSlot>
		{
			#region Public Properties

			/// <summary>
			/// The index (PNU) the slot is mapped to.
			/// </summary>
			public ProfiBusPNU PNU {
				get { return Model.PNU; }
				// Only the PNUSUBINDEX setter assigns this, writing straight into the shared
				// model.
				private set { Model.PNU = value; }
			}

			/// <summary>
			/// The subindex the slot is mapped to.
			/// </summary>
			public int SubIndex {
				get { return Model.SubIndex; }
				set { Model.SubIndex = value; }
			}

			/// <summary>
			/// The combined PNU.SubIndex value.
			/// </summary>
			public long PNUSUBINDEX {
				// Packs PNU and subindex into one number: PNU 917 with subindex 2 gives 91700002.
				// This is the same key built in CreateProfibusTelegramEditorEntries, so a key
				// taken from ReadWritePNU or WritablePNU decodes back here. A subindex of 100000
				// or more would spill into the PNU part.
				get { return ((long)PNU * 100000) + SubIndex; }
				set {
					// Integer division recovers the PNU: 91700002 / 100000 = 917.
					long p = (long)(value / 100000);
					// The remainder is the subindex: 91700002 - 91700000 = 2.
					long i = value - (p * 100000);
					// Raises the change only when either part differs; the parent's
					// TelegramDataSlotPropertyChanged sends an edit to the service on this change,
					// so re-assigning the same key sends nothing.
					if (Model.SubIndex != (int)i || (long)PNU != p) {
						PNU = (ProfiBusPNU)p;
						SubIndex = (int)i;
						OnPropertyChanged(() => PNUSUBINDEX);
					}
				}
			}

			/// <summary>
			/// The offset of the mapped data.
			/// </summary>
			public string Offset {
				get {
					// Unmapped slots (NoPNU) show an empty offset instead of the model's value.
					if (PNU != ProfiBusPNU.NoPNU)
						return Model.Offset.ToString ();
					return "";
				}
				// Empty setter; any assigned value is discarded.
				private set { }
			}

			/// <summary>
			/// The length of the mapped data.
			/// </summary>
			public string Length {
				get {
					// Same rule as Offset: empty text for an unmapped slot.
					if (PNU != ProfiBusPNU.NoPNU)
						return Model.Length.ToString ();
					return "";
				}
				private set { }
			}

			/// <summary>
			/// The index that represents the slot.
			/// </summary>
			public string Slot {
				// Shows the slot enum as its integer value.
				get { return  ((int)Model.Slot).ToString (); }
				private set { }
			}

			/// <summary>
			/// The name of the PNU.
			/// </summary>
			public string Name {
				get { return Model.Name; }
				private set { }
			}

			#endregion Public Properties

			#region Public Constructors

			/// <summary>
			/// Initializes an instance of the TelegramDataSlotViewModel class.
			/// </summary>
			/// <param name="model">The <see cref="TelegramStructure" /> model to mirror.</param>
			public TelegramDataSlotViewModel (TelegramDataSlot model)
				: base (model)
			{
				// empty
			}

			#endregion Public Constructors
		}

		#endregion Nested Classes

		#region Private Fields

		/// <summary>
		/// Selects the interface bits inside the ProfinetInterface register; the bits outside the
		/// mask are kept when the selection changes. Both entries of ProfinetInterfaces, 0 and
		/// 0x00010000, lie inside this mask.
		/// </summary>
		private const int PROFINET_INTERFACE_MASK		= 0x000F0000;

		/// <summary>
		/// Commands are static, looked up once from resources and shared by every instance; each
		/// instance registers its own handlers in the constructor.
		/// </summary>
		private static readonly ICommand ApplyProfinetSettingsCommand	= GetResource<ICommand>("ApplyProfinetSettingsCommand");
		private static readonly ICommand SubscribeToTelegramUpdatesCommand = GetResource<ICommand>("SubscribeToTelegramUpdatesCommand");

		private bool _hasProfibus;
		private bool _hasProfinet;
		private bool _IsSubscribedToTelegram;
		/// <summary>
		/// Starts as -1 cast to the enum; no telegram structure is loaded until a value is assigned
		/// and OnPropertyChanged fetches it.
		/// </summary>
		private ProfiBusTelegramType _selectedTelegram = (ProfiBusTelegramType)(-1);

		/// <summary>
		/// Holds only the masked interface bits, never the full register value.
		/// </summary>
		private int _selectedProfinetInterface;
		/// <summary>
		/// Bitmask built by GetBitmask from the model's control word bits.
		/// </summary>
		private int _controlWord;
		private string _TotalPNUPackageLength;
		private int _statusWord;
		private ComboBoxUnitEntry _selectedPositionUnit;
		private ComboBoxUnitEntry _selectedSpeedUnit;
		private ComboBoxUnitEntry _selectedAccelerationUnit;
		private ComboBoxUnitEntry _selectedFeedConstantUnit;
		private string _FeedConstantCalculated;
		/// <summary>
		/// Cached feed constant: either the value last typed by the user or the numerator/divisor
		/// quotient from CalculateCurrentFeedConstant.
		/// </summary>
		private double _FeedConstant;
		/// <summary>
		/// True when the last feed constant write returned a nonzero result.
		/// </summary>
		private bool _WriteWarning;
		private string _profinetName;
		private Telegram _readTelegram;
		private Telegram _sendTelegram;
		private IList<TelegramDataSlotViewModel> _telegramDataSlots;
		private IDictionary<long, string> _possiblePNU;
		private IEnumerable<ControlWordItem> _controlWordItems;
		private IEnumerable<ControlWordItem> _statusWordItems;
		private readonly IServiceInterface _service;
		/// <summary>
		/// Created disabled in the constructor; UpdateRefreshTimerState turns it on and off.
		/// </summary>
		private readonly DispatcherTimer _refreshTimer;
		/// <summary>
		/// Time of the last refresh that included the Profinet registers; starting at the default
		/// value makes the first tick include them.
		/// </summary>
		private DateTime LastProfinetUpdate;
		/// <summary>
		/// True while a feed constant write is awaited; FeedConstantFactor_PropertyChanged skips
		/// its recalculation during that time.
		/// </summary>
		private bool InternalUpdate = false;

		#endregion Private Fields

		#region Public Properties

		/// <summary>
		/// Assigning this triggers the OnPropertyChanged branch that merges the value into
		/// ProfinetInterface.VolatileValue.
		/// </summary>
		public int SelectedProfinetInterface
		{
			get { return _selectedProfinetInterface; }
			set
			{
				_selectedProfinetInterface = value;
				OnPropertyChanged(() => SelectedProfinetInterface);
			}
		}

		/// <summary>
		/// Set only from ProfibusControlWordPropertyChanged.
		/// </summary>
		public int ControlWord
		{
			get { return _controlWord; }
			private set
			{
				_controlWord = value;
				OnPropertyChanged(() => ControlWord);
			}
		}
		/// <summary>
		/// Formatted text holding the summed slot lengths; rebuilt by SetTelegramStructure and on
		/// culture change.
		/// </summary>
		public string TotalPNUPackageLength
		{
			get { return _TotalPNUPackageLength; }
			private set {
				_TotalPNUPackageLength = value;
				OnPropertyChanged (() => TotalPNUPackageLength);
			}
		}
		public int StatusWord
		{
			get { return _statusWord; }
			private set
			{
				_statusWord = value;
				OnPropertyChanged(() => StatusWord);
			}
		}
		/// <summary>
		/// Gets or sets a value representing the selected position unit.
		/// </summary>
		public ComboBoxUnitEntry SelectedPositionUnit
		{
			get { return _selectedPositionUnit; }
			set
			{
				_selectedPositionUnit = value;
				OnPropertyChanged(() => SelectedPositionUnit);
			}
		}

		/// <summary>
		/// Gets or sets a value representing the selected speed unit.
		/// </summary>
		public ComboBoxUnitEntry SelectedSpeedUnit
		{
			get { return _selectedSpeedUnit; }
			set
			{
				_selectedSpeedUnit = value;
				OnPropertyChanged(() => SelectedSpeedUnit);
			}
		}

		/// <summary>
		/// Gets or sets a value representing the selected acceleration unit.
		/// </summary>
		public ComboBoxUnitEntry SelectedAccelerationUnit
		{
			get { return _selectedAccelerationUnit; }
			set
			{
				_selectedAccelerationUnit = value;
				OnPropertyChanged(() => SelectedAccelerationUnit);
			}
		}

		/// <summary>
		/// Gets or sets a value representing the selected feed constant unit.
		/// </summary>
		public ComboBoxUnitEntry SelectedFeedConstantUnit
		{
			get { return _selectedFeedConstantUnit; }
			set
			{
				_selectedFeedConstantUnit = value;
				OnPropertyChanged(() => SelectedFeedConstantUnit);
			}
		}

		public string FeedConstantCalculated
		{
			get { return _FeedConstantCalculated; }
			private set
			{
				_FeedConstantCalculated = value;
				OnPropertyChanged(() => FeedConstantCalculated);
			}
		}
		/// <summary>
		/// User input Feed constant.
		/// </summary>
		public double FeedConstant
		{
			get { return _FeedConstant; }
			// The setter starts an asynchronous write and returns at once; the getter keeps
			// returning the cached value until the write finishes and the quotient is
			// recalculated.
			set { SetNewFeedConstant(value);}
		}

		/// <summary>
		/// Set from the result of the feed constant write in SetNewFeedConstant.
		/// </summary>
		public bool WriteWarning {
			get { return _WriteWarning; }
			private set {
				_WriteWarning = value;
				OnPropertyChanged (() => WriteWarning);
			}
		}

		/// <summary>
		/// Whether the attached drive has LEIX.16.X-AN-PROFIBUS installed.
		/// </summary>
		public bool HasProfibus
		{
			get { return _hasProfibus; }
			private set
			{
				_hasProfibus = value;
				OnPropertyChanged(() => HasProfibus);
			}
		}

		/// <summary>
		/// Whether the attached drive has LEIX.16.X-AN-PROFINET installed.
		/// </summary>
		public bool HasProfinet
		{
			get { return _hasProfinet; }
			private set
			{
				_hasProfinet = value;
				OnPropertyChanged(() => HasProfinet);
			}
		}

		public string ProfinetName
		{
			get { return _profinetName; }
			// Goes through validation that throws on an invalid name; the backing field changes
			// only when the model raises its Value change in ProfinetNamePropertyChanged.
			set { SetProfinetName(value); }
		}

		/// <summary>
		/// Flipped by SubscribeToTelegramUpdates together with the service subscription.
		/// </summary>
		public bool IsSubscribedToTelegram {
			get { return _IsSubscribedToTelegram; }
			private set {
				_IsSubscribedToTelegram = value;
				OnPropertyChanged (() => IsSubscribedToTelegram);
			}
		}

		/// <summary>
		/// Replaced as a whole on each TelegramUpdated event.
		/// </summary>
		public Telegram ReadTelegram {
			get { return _readTelegram; }
			private set {
				_readTelegram = value;
				OnPropertyChanged (() => ReadTelegram);
			}
		}

		public Telegram SendTelegram {
			get { return _sendTelegram; }
			private set {
				_sendTelegram = value;
				OnPropertyChanged (() => SendTelegram);
			}
		}

		/// <summary>
		/// The currently edited PROFIBUS telegram type.
		/// </summary>
		public ProfiBusTelegramType SelectedTelegram {
			get { return _selectedTelegram; }
			set {
				_selectedTelegram = value;
				OnPropertyChanged (() => SelectedTelegram);
			}
		}

		/// <summary>
		/// Replaced as a whole by SetTelegramStructure; the old slots' handlers are detached first.
		/// </summary>
		public IList<TelegramDataSlotViewModel> TelegramDataSlots {
			get { return _telegramDataSlots; }
			private set {
				_telegramDataSlots = value;
				OnPropertyChanged (() => TelegramDataSlots);
			}
		}

		/// <summary>
		/// A collection of all available interfaces for the Profinet function.
		/// (Currently selects between onboard and extension card.)
		/// </summary>
		public IEnumerable<ComboBoxEntry<int>> ProfinetInterfaces { get; private set; }

		public IEnumerable<ComboBoxUnitEntry> PositionUnits { get; private set; }

		public IEnumerable<ComboBoxUnitEntry> SpeedUnits { get; private set; }

		public IEnumerable<ComboBoxUnitEntry> AccelerationUnits { get; private set; }

		public IEnumerable<ComboBoxUnitEntry> FeedConstantUnits { get; private set; }

		/// <summary>
		/// A collection of all available PROFIBUS telegram types.
		/// </summary>
		public IDictionary<ProfiBusTelegramType, string> PossibleTelegrams { get; private set; }

		/// <summary>
		/// A collection of all available PNUs.
		/// </summary>
		public IDictionary<long, string> ReadWritePNU { get; private set; }
		/// <summary>
		/// A collection of all available PNUs that can be written.
		/// </summary>
		public IDictionary<long, string> WritablePNU { get; private set; }

		/// <summary>
		/// Points at either WritablePNU or ReadWritePNU, chosen by telegram type in
		/// SetTelegramStructure.
		/// </summary>
		public IDictionary<long, string> PossiblePNU {
			get { return _possiblePNU; }
			private set {
				_possiblePNU = value;
				OnPropertyChanged (() => PossiblePNU);
			}
		}

		/// <summary>
		/// Null until the first operation mode event; then replaced by one of the three
		/// Create...ControlWordEntries methods.
		/// </summary>
		public IEnumerable<ControlWordItem> ControlWordItems {
			get { return _controlWordItems; }
			private set {
				_controlWordItems = value;
				OnPropertyChanged (() => ControlWordItems);
			}
		}

		public IEnumerable<ControlWordItem> StatusWordItems {
			get { return _statusWordItems; }
			private set {
				_statusWordItems = value;
				OnPropertyChanged (() => StatusWordItems);
			}
		}

		/// <summary>
		/// Gets the model that defines this view model.
		/// </summary>
		public new item.FenriVo.Models.Parameters.Interop.Profibus Model { get { return (item.FenriVo.Models.Parameters.Interop.Profibus)base.Model; } }

		#endregion Public Properties

		#region Public Constructors

		/// <summary>
		/// Initializes an instance of the Profibus class.
		/// </summary>
		/// <param name="service">The service interface to use when transferring Profibus data.</param>
		public Profibus(IServiceInterface service) :
			base(service.GetProfibus())
		{
			// Page title and help keys are resource lookups, not display text.
			Title = new TranslatedString("Title_Profibus");
			HelpSearchKey = "Help_Profibus";
			HelpResource = "InterOpProfiBusHelp";

			_service = service;

			// The PNU dictionaries must exist before SetTelegramStructure runs, because it picks
			// PossiblePNU from them.
			CreateProfibusTelegramEditorEntries();
			CreateProfinetInterfaceEntries();
			CreatePositionUnitEntries();
			CreateSpeedUnitEntries();
			CreateAccelerationUnitEntries();
			CreateFeedConstantUnitEntries();

			// Service events feed the live telegram values and structure updates into this page.
			_service.TelegramUpdated += TelegramUpdated;
			_service.TelegramStructureChanged += TelegramStructureChanged;

			// The Apply command is only executable while CanApplyProfinetSettings returns true.
			CommandHandler.Register(ApplyProfinetSettingsCommand, CanApplyProfinetSettings, ApplyProfinetSettings);
			CommandHandler.Register(SubscribeToTelegramUpdatesCommand, SubscribeToTelegramUpdates);

			// 10 Hz refresh rate for the Profinet registers
			_refreshTimer = new DispatcherTimer();
			// Interval 100 ms; the timer stays off until UpdateRefreshTimerState enables it.
			_refreshTimer.Tick += RefreshTimerElapsed;
			_refreshTimer.Interval = TimeSpan.FromMilliseconds(100);

			// Each model parameter change is routed to a handler that refreshes the matching
			// view-model property.
			Model.ConnectionStatus.PropertyChanged += ConnectionStatusPropertyChanged;
			Model.OperationMode.PropertyChanged += OperationModePropertyChanged;
			Model.TechModule.PropertyChanged += TechModulePropertyChanged;
			Model.ProfinetName.PropertyChanged += ProfinetNamePropertyChanged;
			Model.ProfinetInterface.PropertyChanged += ProfinetInterfacePropertyChanged;
			Model.ProfibusControlWord.PropertyChanged += ProfibusControlWordPropertyChanged;
			Model.ProfibusStatusWord.PropertyChanged += ProfibusStatusWordPropertyChanged;
			Model.PositionBaseUnit.PropertyChanged += PositionPropertyChanged;
			Model.PositionUnitScale.PropertyChanged += PositionPropertyChanged;
			Model.SpeedBaseUnit.PropertyChanged += SpeedPropertyChanged;
			Model.SpeedUnitScale.PropertyChanged += SpeedPropertyChanged;
			Model.AccelerationBaseUnit.PropertyChanged += AccelerationPropertyChanged;
			Model.AccelerationUnitScale.PropertyChanged += AccelerationPropertyChanged;
			Model.FeedConstantBaseUnit.PropertyChanged += FeedConstantPropertyChanged;
			Model.FeedConstantUnitScale.PropertyChanged += FeedConstantPropertyChanged;
			// Numerator and divisor share one handler because both feed the same quotient.
			Model.FeedConstantNumerator.PropertyChanged += FeedConstantFactor_PropertyChanged;
			Model.FeedConstantDivisor.PropertyChanged += FeedConstantFactor_PropertyChanged;

			// Package length text is re-translated whenever the UI culture changes.
			TranslationEngine.Engine.CultureChanged += Engine_CultureChanged;

		}

		#endregion Public Constructors

		#region Event Handler

		/// <summary>
		/// Recomputes the package length text in the new language with the same sum as
		/// SetTelegramStructure.
		/// </summary>
		void Engine_CultureChanged (object sender, EventArgs e)
		{
			// Starts at 1 and adds the Length of each mapped slot: mapped slots of length 2 and 4
			// plus one NoPNU slot give 7.
			uint packageLength = 1;
			if (TelegramDataSlots != null) {
				foreach (var tds in TelegramDataSlots) {
					if (tds.PNU != ProfiBusPNU.NoPNU)
						packageLength += tds.Model.Length;
				}
			}
			// The translated string is used as a format with the length in place {0}.
			TotalPNUPackageLength = string.Format (TranslationEngine.Engine.TranslateString ("Text_PackageLength"), packageLength);
		}


		#endregion Event Handler

		#region Private Methods

		private void CreateProfibusTelegramEditorEntries()
		{
			// add all valid possible telegram types
			// Only the Standard telegrams, editing is not allowed for the special ones
			PossibleTelegrams = new Dictionary<ProfiBusTelegramType, string>();
			// Keeps only enum values ordered before VelocityControl, so this depends on the enum's
			// declared order.
			foreach (var v in Enum.GetValues(typeof(ProfiBusTelegramType)).Cast<ProfiBusTelegramType>().Where(x=>x<ProfiBusTelegramType.VelocityControl))
				PossibleTelegrams.Add(v, v.ToString());

			// Both dictionaries use the key PNU * 100000 + SubIndex, the same encoding as
			// TelegramDataSlotViewModel.PNUSUBINDEX; a duplicate PNU/subindex pair from the
			// service would make Add throw.
			ReadWritePNU = new Dictionary<long, string>();
			WritablePNU = new Dictionary<long, string>();
			// list all available PNUs
			foreach (var pnu in _service.GetPossiblePNUs())
			{
				// generate the expected key for the pnu/subindex combination
				long key = ((long)pnu.PNU * 100000) + pnu.SubIndex;
				// Pads the PNU number to width 4 so the list entries line up: 47 becomes "  47".
				string pad = ((int)pnu.PNU).ToString ().PadLeft (4, ' ');
				// generate the description text for the pnu/subindex combination
				string desc = string.Format("{0}.{1} {2}", pad, pnu.SubIndex, pnu.DisplayName);
				// add the pnu to the list of available pnus
				ReadWritePNU.Add (key, desc);
				// check whether only read is allowed for the pnu
				if (!pnu.IsReadOnly)
					// add the pnu to the list of available writable pnus
					WritablePNU.Add (key, desc);
			}
		}

		/// <summary>
		/// Skips the write when the value equals the cache. InternalUpdate stays set across the
		/// await so numerator/divisor changes during the write do not overwrite the cache;
		/// afterwards the quotient is read back from the model, so the shown value becomes whatever
		/// the model then holds.
		/// </summary>
		private async void SetNewFeedConstant(double value)
		{
			if (_FeedConstant != value) {
				_FeedConstant = value;
				InternalUpdate = true;
				var result = await _service.SetProfibusFeedConstant (value);
				// Any nonzero result raises WriteWarning; a zero result clears it.
				WriteWarning = (result != 0);
				InternalUpdate = false;
				CalculateCurrentFeedConstant ();
			}
		}

		/// <summary>
		/// Quotient of the model's numerator and divisor: numerator 10 with divisor 4 gives 2.5. It
		/// writes the backing field directly, so no service write is started.
		/// </summary>
		private void CalculateCurrentFeedConstant()
		{
			double numerator = (double)Model.FeedConstantNumerator.Value;
			double divisor = (double)Model.FeedConstantDivisor.Value;
			double result = (numerator / divisor);
			_FeedConstant = result;
			OnPropertyChanged (() => FeedConstant);
		}

		/// <summary>
		/// Ignored while SetNewFeedConstant is awaiting its own write.
		/// </summary>
		private void FeedConstantFactor_PropertyChanged (object sender, PropertyChangedEventArgs e)
		{
			if (!InternalUpdate)
				CalculateCurrentFeedConstant ();
		}

		/// <summary>
		/// Releases resources used by the ViewModel.
		/// </summary>
		/// <param name="isDisposing">Whether the cleanup is disposing of resources or just cleaning up garbage.</param>
		protected override void Dispose(bool isDisposing)
		{
			// Detaches model handlers only on explicit disposal.
			if (isDisposing)
			{
				Model.TechModule.PropertyChanged -= TechModulePropertyChanged;
				Model.ProfinetInterface.PropertyChanged -= ProfinetInterfacePropertyChanged;
				Model.ProfibusControlWord.PropertyChanged -= ProfibusControlWordPropertyChanged;
				Model.ProfibusStatusWord.PropertyChanged -= ProfibusStatusWordPropertyChanged;
				Model.PositionBaseUnit.PropertyChanged -= PositionPropertyChanged;
				Model.PositionUnitScale.PropertyChanged -= PositionPropertyChanged;
				Model.SpeedBaseUnit.PropertyChanged -= SpeedPropertyChanged;
				Model.SpeedUnitScale.PropertyChanged -= SpeedPropertyChanged;
				Model.AccelerationBaseUnit.PropertyChanged -= AccelerationPropertyChanged;
				Model.AccelerationUnitScale.PropertyChanged -= AccelerationPropertyChanged;
				Model.FeedConstantBaseUnit.PropertyChanged -= FeedConstantPropertyChanged;
				Model.FeedConstantUnitScale.PropertyChanged -= FeedConstantPropertyChanged;
			}

			// Base cleanup runs in both cases.
			base.Dispose(isDisposing);
		}

		private void CreateProfinetInterfaceEntries()
		{
			// The two values are the interface bits merged into and read from the register through
			// PROFINET_INTERFACE_MASK.
			ProfinetInterfaces = new List<ComboBoxEntry<int>>
			{
				new ComboBoxEntry<int>(new TranslatedString("ComboBox_Interface_OnBoard"), 0x00000000),
				new ComboBoxEntry<int>(new TranslatedString("ComboBox_Interface_Profinet"), 0x00010000),
			};
		}

		/// <summary>
		/// Each list has 16 entries, indices 0 to 15, which ProfibusControlWordPropertyChanged and
		/// ProfibusStatusWordPropertyChanged use to index the bit arrays. Inverted items show the
		/// negated bit; error and warning flags mark the fault and warning status bits.
		/// </summary>
		private void CreateTorqueRegulationControlWordEntries()
		{
			ControlWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Control_Off")) { IsInverted = true },
				new ControlWordItem (1, new TranslatedString ("Label_Control_CoastStop")) { IsInverted = true },
				new ControlWordItem (2, new TranslatedString ("Label_Control_QuickStop")) { IsInverted = true },
				new ControlWordItem (3, new TranslatedString ("Label_Control_EnableOperation")),
				new ControlWordItem (4, "Bit 4"),
				new ControlWordItem (5, "Bit 5"),
				new ControlWordItem (6, "Bit 6"),
				new ControlWordItem (7, new TranslatedString ("Label_Control_ClearErrors")),
				new ControlWordItem (8, "Bit 8"),
				new ControlWordItem (9, "Bit 9"),
				new ControlWordItem (10, new TranslatedString ("Label_Control_SPSControl")),
				new ControlWordItem (11, "Bit 11"),
				new ControlWordItem (12, "Bit 12"),
				new ControlWordItem (13, "Bit 13"),
				new ControlWordItem (14, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Control_DeviceSpecific")),
			};

			StatusWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Status_ReadyToSwitchOn")),
				new ControlWordItem (1, new TranslatedString ("Label_Status_ReadyToOperate")),
				new ControlWordItem (2, new TranslatedString ("Label_Status_OperationEnabled")),
				new ControlWordItem (3, new TranslatedString ("Label_Status_FaultPresent")) { IsError = true },
				new ControlWordItem (4, new TranslatedString ("Label_Status_Off2")) { IsInverted = true },
				new ControlWordItem (5, new TranslatedString ("Label_Status_Off3")) { IsInverted = true },
				new ControlWordItem (6, new TranslatedString ("Label_Status_SwitchingOnInhibited")),
				new ControlWordItem (7, new TranslatedString ("Label_Status_WarningPresent")) { IsWarning = true },
				new ControlWordItem (8, "Bit 8"),
				new ControlWordItem (9, new TranslatedString ("Label_Status_ControlledBySPS")),
				new ControlWordItem (10, "Bit 10"),
				new ControlWordItem (11, "Bit 11"),
				new ControlWordItem (12, "Bit 12"),
				new ControlWordItem (13, "Bit 13"),
				new ControlWordItem (14, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Status_DeviceSpecific")),
			};
		}

		/// <summary>
		/// Same 16-bit layout as the torque tables, with labels for the speed regulation bits 4 to
		/// 13.
		/// </summary>
		private void CreateSpeedRegulationControlWordEntries()
		{
			ControlWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Control_Off")) { IsInverted = true },
				new ControlWordItem (1, new TranslatedString ("Label_Control_CoastStop")) { IsInverted = true },
				new ControlWordItem (2, new TranslatedString ("Label_Control_QuickStop")) { IsInverted = true },
				new ControlWordItem (3, new TranslatedString ("Label_Control_EnableOperation")),
				new ControlWordItem (4, new TranslatedString ("Label_Control_ActivateRampGenerator")),
				new ControlWordItem (5, new TranslatedString ("Label_Control_ContinueRampGenerator")),
				new ControlWordItem (6, new TranslatedString ("Label_Control_UnlockSetpoint")),
				new ControlWordItem (7, new TranslatedString ("Label_Control_ClearErrors")),
				new ControlWordItem (8, new TranslatedString ("Label_Control_Inching1")),
				new ControlWordItem (9, new TranslatedString ("Label_Control_Inching2")),
				new ControlWordItem (10, new TranslatedString ("Label_Control_SPSControl")),
				new ControlWordItem (11, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (12, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (13, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (14, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Control_DeviceSpecific"))
			};

			StatusWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Status_ReadyToSwitchOn")),
				new ControlWordItem (1, new TranslatedString ("Label_Status_ReadyToOperate")),
				new ControlWordItem (2, new TranslatedString ("Label_Status_OperationEnabled")),
				new ControlWordItem (3, new TranslatedString ("Label_Status_FaultPresent")) { IsError = true },
				new ControlWordItem (4, new TranslatedString ("Label_Status_Off2")) { IsInverted = true },
				new ControlWordItem (5, new TranslatedString ("Label_Status_Off3")) { IsInverted = true },
				new ControlWordItem (6, new TranslatedString ("Label_Status_SwitchingOnInhibited")),
				new ControlWordItem (7, new TranslatedString ("Label_Status_WarningPresent")) { IsWarning = true },
				new ControlWordItem (8, new TranslatedString ("Label_Status_SpeedErrorWithinThreshold")),
				new ControlWordItem (9, new TranslatedString ("Label_Status_ControlledBySPS")),
				new ControlWordItem (10, new TranslatedString ("Label_Status_SpeedReached")),
				new ControlWordItem (11, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (12, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (13, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (14, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Status_DeviceSpecific"))
			};
		}

		/// <summary>
		/// Same 16-bit layout, with labels for positioning; bits 4, 5 and 12 of the control word
		/// are shown inverted.
		/// </summary>
		private void CreatePositioningControlWordEntries()
		{
			ControlWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Control_Off")) { IsInverted = true },
				new ControlWordItem (1, new TranslatedString ("Label_Control_CoastStop")) { IsInverted = true },
				new ControlWordItem (2, new TranslatedString ("Label_Control_QuickStop")) { IsInverted = true },
				new ControlWordItem (3, new TranslatedString ("Label_Control_EnableOperation")),
				new ControlWordItem (4, new TranslatedString("Label_Control_CancelOrder")) { IsInverted = true },
				new ControlWordItem (5, new TranslatedString("Label_Control_IntermediateStop")) { IsInverted = true },
				new ControlWordItem (6, new TranslatedString ("Label_Control_ActivateDriveOrder")),
				new ControlWordItem (7, new TranslatedString ("Label_Control_ClearErrors")),
				new ControlWordItem (8, new TranslatedString ("Label_Control_Inching1")),
				new ControlWordItem (9, new TranslatedString ("Label_Control_Inching2")),
				new ControlWordItem (10, new TranslatedString ("Label_Control_SPSControl")),
				new ControlWordItem (11, new TranslatedString ("Label_Control_StartReferenceDrive")),
				new ControlWordItem (12, new TranslatedString("Label_Control_AbsolutePositioning")) { IsInverted = true },
				new ControlWordItem (13, new TranslatedString ("Label_Control_CancelPositioning")),
				new ControlWordItem (14, new TranslatedString ("Label_Control_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Control_DeviceSpecific"))
			};
			StatusWordItems = new List<ControlWordItem>
			{
				new ControlWordItem (0, new TranslatedString ("Label_Status_ReadyToSwitchOn")),
				new ControlWordItem (1, new TranslatedString ("Label_Status_ReadyToOperate")),
				new ControlWordItem (2, new TranslatedString ("Label_Status_OperationEnabled")),
				new ControlWordItem (3, new TranslatedString ("Label_Status_FaultPresent")) { IsError = true },
				new ControlWordItem (4, new TranslatedString ("Label_Status_Off2")) { IsInverted = true },
				new ControlWordItem (5, new TranslatedString ("Label_Status_Off3")) { IsInverted = true },
				new ControlWordItem (6, new TranslatedString ("Label_Status_SwitchingOnInhibited")),
				new ControlWordItem (7, new TranslatedString ("Label_Status_WarningPresent")) { IsWarning = true },
				new ControlWordItem (8, new TranslatedString ("Label_Status_ContouringErrorWithinThreshold")),
				new ControlWordItem (9, new TranslatedString ("Label_Status_ControlledBySPS")),
				new ControlWordItem (10, new TranslatedString ("Label_Status_TargetReached")),
				new ControlWordItem (11, new TranslatedString ("Label_Status_ReferencePositionValid")),
				new ControlWordItem (12, new TranslatedString ("Label_Status_TraversingTaskAcknowledge")),
				new ControlWordItem (13, new TranslatedString ("Label_Status_DriveStopped")),
				new ControlWordItem (14, new TranslatedString ("Label_Status_DeviceSpecific")),
				new ControlWordItem (15, new TranslatedString ("Label_Status_DeviceSpecific"))
			};
		}

		private void CreatePositionUnitEntries()
		{
			// The model-to-view lookup in PositionPropertyChanged matches each entry's Unit and
			// Scale, so these pairs must stay unique within the list; a model pair with no entry
			// selects null.
			PositionUnits = new List<ComboBoxUnitEntry>
			{
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Increments"), 0, 252, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Degrees"), 1, 12, 80),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Radians"), 2, 12, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Revolutions"), 3, 253, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_MilliRevolutions"), 4, 253, -3),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Meters"), 5, 1, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Millimeters"), 6, 1, -3),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Position_Micrometers"), 7, 1, -6)
			};
		}

		/// <summary>
		/// Looked up by Unit and Scale in SpeedPropertyChanged, so the pairs must stay unique.
		/// </summary>
		private void CreateSpeedUnitEntries()
		{
			SpeedUnits = new List<ComboBoxUnitEntry>
			{
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_DegreesPerSecond"), 0, 34, 80),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_RadiansPerSecond"), 1, 34, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_RevolutionsPerSecond"), 2, 11, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_RevolutionsPerMinute"), 3, 11, 67),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_MetersPerSecond"), 4, 13, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_MillimetersPerSecond"), 5, 13, -3),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_MicrometersPerSecond"), 6, 13, -6),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_IncrementsPerSecond"), 7, 251, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Speed_IncrementsPerMinute"), 8, 251, 67)
			};
		}

		/// <summary>
		/// Looked up by Unit and Scale in AccelerationPropertyChanged, so the pairs must stay
		/// unique.
		/// </summary>
		private void CreateAccelerationUnitEntries()
		{
			AccelerationUnits = new List<ComboBoxUnitEntry>
			{
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_DegreesPerSecond"), 0, 250, 80),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_RadiansPerSecond"), 1, 250, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_RevolutionsPerSecond"), 2, 249, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_RevolutionsPerMinute"), 3, 249, 67),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_MetersPerSecond"), 4, 31, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_MillimetersPerSecond"), 5, 31, -3),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_MicrometersPerSecond"), 6, 31, -6),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_IncrementsPerSecond"), 7, 248, 0),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_Acceleration_IncrementsPerMinute"), 8, 248, 67)
			};
		}

		/// <summary>
		/// Looked up by Unit and Scale in FeedConstantPropertyChanged, so the pairs must stay
		/// unique.
		/// </summary>
		private void CreateFeedConstantUnitEntries()
		{
			FeedConstantUnits = new List<ComboBoxUnitEntry>
			{
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_FeedConstant_MillimetersPerRevolution"), 0, 35, -3),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_FeedConstant_MicrometersPerRevolution"), 1, 35, -6),
				new ComboBoxUnitEntry(new TranslatedString("ComboBox_FeedConstant_None"), 2, 0, 0)
			};
		}

		/// <summary>
		/// Runs when either the base unit or the scale parameter changes; both are read fresh each
		/// time, so the selection matches the current pair.
		/// </summary>
		private void PositionPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName.Equals("Value"))
			{
				// Keyed on the currently selected entry, the same lock the write-back branch in
				// OnPropertyChanged uses. If no entry matches, the selection becomes null, and
				// OnPropertyChanged writes nothing back for a null selection.
				ExclusiveRefreshLock.LockExecute (SelectedPositionUnit, () => {
					var unit = Model.PositionBaseUnit.Value;
					var scale = Model.PositionUnitScale.Value;
					SelectedPositionUnit = PositionUnits.FirstOrDefault(x => x.Unit == unit && x.Scale == scale);
				});
			}
		}

		private void SpeedPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName.Equals("Value"))
			{
				ExclusiveRefreshLock.LockExecute (SelectedSpeedUnit, () => {
					var unit = Model.SpeedBaseUnit.Value;
					var scale = Model.SpeedUnitScale.Value;
					SelectedSpeedUnit = SpeedUnits.FirstOrDefault(x => x.Unit == unit && x.Scale == scale);
				});
			}
		}

		private void AccelerationPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName.Equals("Value"))
			{
				ExclusiveRefreshLock.LockExecute (SelectedAccelerationUnit, () => {
					var unit = Model.AccelerationBaseUnit.Value;
					var scale = Model.AccelerationUnitScale.Value;
					SelectedAccelerationUnit = AccelerationUnits.FirstOrDefault(x => x.Unit == unit && x.Scale == scale);
				});
			}
		}

		/// <summary>
		/// PropertyChanged Eventhandler for FeedConstant
		/// </summary>
		/// <param name="sender">Origin of the property change.</param>
		/// <param name="e">Event properties.</param>
		private void FeedConstantPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName.Equals("Value"))
			{
				ExclusiveRefreshLock.LockExecute (SelectedFeedConstantUnit, () => {
					var unit = Model.FeedConstantBaseUnit.Value;
					var scale = Model.FeedConstantUnitScale.Value;
					SelectedFeedConstantUnit = FeedConstantUnits.FirstOrDefault(x => x.Unit == unit && x.Scale == scale);
				});
			}
		}

		/// <summary>
		/// Enabled only while the pending (volatile) interface or port value differs from the
		/// applied one.
		/// </summary>
		private bool CanApplyProfinetSettings()
		{
			// can only set, when one of the parameter was changed
			return (Model.ProfinetInterface.VolatileValue != Model.ProfinetInterface.Value ||
				Model.ProfinetPort.VolatileValue != Model.ProfinetPort.Value);
		}

		/// <summary>
		/// Both pending values are applied before the controller is saved and reset.
		/// </summary>
		private void ApplyProfinetSettings()
		{
			Model.ProfinetInterface.ApplyVolatileValue();
			Model.ProfinetPort.ApplyVolatileValue();
			_service.SaveAndResetController();
		}

		private void SetProfinetName(string name)
		{
			// Requires a lowercase letter first, up to 63 characters of lowercase letters, digits
			// and hyphens in the first label, and at most three more dot-separated labels:
			// "drive-1" passes, "Drive" and "1drive" fail.
			const string Pattern = @"^[a-z]([a-z0-9\-]{0,62})?(\.[a-z0-9\-]{0,63}){0,3}$";
			if (name == null || !Regex.IsMatch(name, Pattern))
			{
				// Shows the error and then throws, so the model's name is not written for invalid
				// input.
				Message.Show("Error_InvalidProfinetName", "Title_InvalidProfinetName");
				throw new ArgumentException("Invalid device name.");
			}
			Model.ProfinetName.Value = name;
		}

		#endregion Private Methods

		#region Protected Methods

		/// <summary>
		/// Handles changes in the properties of the page ViewModel.
		/// </summary>
		/// <param name="property">The property that changed.</param>
		protected override async void OnPropertyChanged(PropertyName property)
		{
			// Page activation both starts or stops the refresh timer and subscribes or
			// unsubscribes the telegram.
			if (property.Equals(() => IsActive))
			{
				UpdateRefreshTimerState();

				// subscribe or unsubscribe the telegram
				if (IsActive)
					_service.SubscribeTelegram();
				else
					_service.UnsubscribeTelegram();
			}
			else if (property.Equals(() => this.SelectedProfinetInterface))
			{
				// Clears the masked bits and ORs in the selection: register 0x00010005 with
				// selection 0 becomes 0x00000005.
				ExclusiveRefreshLock.LockExecute (Model.ProfinetInterface, () => {
					int value = Model.ProfinetInterface.VolatileValue;
					value &= ~PROFINET_INTERFACE_MASK;
					value |= SelectedProfinetInterface;
					Model.ProfinetInterface.VolatileValue = value;
					// The information message appears only for the 0x00010000 entry.
					if (SelectedProfinetInterface == 0x00010000)
						Message.Show("Warning_ProfinetEthernetDisabled", "Title_Information", MessageButton.OK);

				});
				
			}
			else if (property.Equals(() => this.SelectedPositionUnit) && this.SelectedPositionUnit != null)
			{
				// Writes both unit and scale of the chosen entry to the model; the lock matches
				// the one in PositionPropertyChanged.
				ExclusiveRefreshLock.LockExecute (SelectedPositionUnit, () => {
					Model.PositionBaseUnit.Value = (int)SelectedPositionUnit.Unit;
					Model.PositionUnitScale.Value = (int)SelectedPositionUnit.Scale;
				});
			}
			else if (property.Equals(() => this.SelectedSpeedUnit) && this.SelectedSpeedUnit != null)
			{
				// Writes speed unit and scale under the same lock as SpeedPropertyChanged.
				ExclusiveRefreshLock.LockExecute (SelectedSpeedUnit, () => {
					Model.SpeedBaseUnit.Value = (int)SelectedSpeedUnit.Unit;
					Model.SpeedUnitScale.Value = (int)SelectedSpeedUnit.Scale;
				});
			}
			else if (property.Equals(() => this.SelectedAccelerationUnit) && this.SelectedAccelerationUnit != null)
			{
				// Writes acceleration unit and scale under the same lock as
				// AccelerationPropertyChanged.
				ExclusiveRefreshLock.LockExecute (SelectedAccelerationUnit, () => {
					Model.AccelerationBaseUnit.Value = (int)SelectedAccelerationUnit.Unit;
					Model.AccelerationUnitScale.Value = (int)SelectedAccelerationUnit.Scale;
				});
			}
			else if (property.Equals(() => this.SelectedFeedConstantUnit) && this.SelectedFeedConstantUnit != null)
			{
				// Writes feed constant unit and scale under the same lock as
				// FeedConstantPropertyChanged.
				ExclusiveRefreshLock.LockExecute (SelectedFeedConstantUnit, () => {
					Model.FeedConstantBaseUnit.Value = (int)SelectedFeedConstantUnit.Unit;
					Model.FeedConstantUnitScale.Value = (int)SelectedFeedConstantUnit.Scale;
				});
			}
			else if (property.Equals(() => SelectedTelegram))
			{
				// Because the method returns at this await, the base notification for
				// SelectedTelegram is raised only after the structure has arrived.
				SetTelegramStructure (await _service.GetTelegramStructure (SelectedTelegram));
			}

			// Every property change reaches the base, after any branch above.
			base.OnPropertyChanged(property);
		}

		/// <summary>
		/// Toggles the subscription each time the command runs, keeping IsSubscribedToTelegram in
		/// step with the service call.
		/// </summary>
		private void SubscribeToTelegramUpdates()
		{
			if (IsSubscribedToTelegram) {
				_service.UnsubscribeTelegram ();
				IsSubscribedToTelegram = false;
			}
			else{
				_service.SubscribeTelegram ();
				IsSubscribedToTelegram = true;
			}
		}

		#endregion Protected Methods

		#region Event Handlers

		/// <summary>
		/// Replaces both telegrams from the event; no filtering by telegram type.
		/// </summary>
		private void TelegramUpdated(TelegramEventArgs e)
		{
			ReadTelegram = e.ReadTelegram;
			SendTelegram = e.SendTelegram;
		}

		private void SetTelegramStructure(TelegramStructure telegram) {
			// Standard1 to Standard3 inclusive, by enum order, take WritablePNU; every other type
			// takes ReadWritePNU.
			bool readAndWritable = (telegram.TelegramType >= ProfiBusTelegramType.Standard1 && telegram.TelegramType <= ProfiBusTelegramType.Standard3);
			// readonly pnus when telegram is not read/write enabled
			PossiblePNU = (readAndWritable?WritablePNU:ReadWritePNU);
			// Old slot view models are detached so their later changes no longer send edits to the
			// service.
			if (TelegramDataSlots != null) {
				foreach (var tds in TelegramDataSlots)
					tds.PropertyChanged -= TelegramDataSlotPropertyChanged;
			}

			// Wraps each model slot in a new view model; ToList fixes the collection so handlers
			// are attached to the same instances shown.
			TelegramDataSlots = telegram.Structure.Values.Select(x => new TelegramDataSlotViewModel(x)).ToList();

			// Starts at 1 and adds each mapped slot's Length, as in Engine_CultureChanged.
			uint packageLength = 1;
			if (TelegramDataSlots != null) {
				foreach (var tds in TelegramDataSlots) {
					tds.PropertyChanged += TelegramDataSlotPropertyChanged;
					if (tds.PNU != ProfiBusPNU.NoPNU)
						packageLength += tds.Model.Length;
				}
			}
			TotalPNUPackageLength = string.Format (TranslationEngine.Engine.TranslateString("Text_PackageLength"),packageLength);
		}

		private void TelegramDataSlotPropertyChanged (object sender, PropertyChangedEventArgs e)
		{
			// Sender is always a slot view model, since only those get this handler attached.
			TelegramDataSlotViewModel viewmodel = sender as TelegramDataSlotViewModel;
			TelegramDataSlot model = viewmodel.Model;

			// Only a PNUSUBINDEX change is sent; by then the setter has already written PNU and
			// subindex into the model read here.
			if (e.PropertyEquals (() => viewmodel.PNUSUBINDEX))
				_service.EditTelegramStructure(SelectedTelegram, model.Slot, model.PNU, model.SubIndex);
		}

		/// <summary>
		/// Structure events for other telegram types are dropped.
		/// </summary>
		private void TelegramStructureChanged(TelegramStructure obj) {

			// ignore updates that aren't for the current telegram
			if (SelectedTelegram != obj.TelegramType)
				return;

			SetTelegramStructure (obj);
		}

		/// <summary>
		/// A connection change can start or stop polling.
		/// </summary>
		private void ConnectionStatusPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyEquals(() => Model.ConnectionStatus.Value))
				UpdateRefreshTimerState();
		}

		private void OperationModePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// Operation mode bits 2, 3 and 4 are checked in that order and the first set one wins;
			// if none is set the previous lists stay.
			if (e.PropertyEquals(() => Model.OperationMode.Values))
			{
				if (Model.OperationMode.Values[2])
					CreateTorqueRegulationControlWordEntries();
				else if (Model.OperationMode.Values[3])
					CreateSpeedRegulationControlWordEntries();
				else if (Model.OperationMode.Values[4])
					CreatePositioningControlWordEntries();
			}
		}

		private void TechModulePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyEquals(() => Model.TechModule.Value))
			{
				var value = Model.TechModule.Value;
				// Each flag is true for one specific TechModule value, or both are true when
				// Options.IsGodModeActive; the page is enabled when either is true.
				HasProfibus = (value == 0x200) || Options.IsGodModeActive;
				HasProfinet = (value == 0x260) || Options.IsGodModeActive;
				IsEnabled = HasProfibus | HasProfinet;
			}
		}

		private void ProfinetNamePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "Value")
			{
				// Writes the backing field directly, so values coming from the model skip the name
				// validation in SetProfinetName.
				_profinetName = Model.ProfinetName.Value;
				OnPropertyChanged(() => ProfinetName);
			}
		}

		private void ProfinetInterfacePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyEquals(() => Model.ProfinetInterface.VolatileValue))
			{
				ExclusiveRefreshLock.LockExecute (Model.ProfinetInterface, () => {
					int value = Model.ProfinetInterface.VolatileValue;
					// Keeps only the interface bits: 0x00010005 becomes 0x00010000.
					SelectedProfinetInterface = (value & PROFINET_INTERFACE_MASK);
				});
				
			}
		}

		private void ProfibusControlWordPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyEquals(() => Model.ProfibusControlWord.Values))
			{
				// Updates the whole word first, then each item's bit by its Index; a null item
				// list is skipped.
				ControlWord = Model.ProfibusControlWord.Values.GetBitmask();
				foreach (var item in ControlWordItems ?? Enumerable.Empty<ControlWordItem>())
					item.IsActive = Model.ProfibusControlWord.Values[item.Index];
			}
		}

		private void ProfibusStatusWordPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyEquals(() => Model.ProfibusStatusWord.Values))
			{
				// Same as the control word: whole word, then each status item by Index.
				StatusWord = Model.ProfibusStatusWord.Values.GetBitmask();
				foreach (var item in StatusWordItems ?? Enumerable.Empty<ControlWordItem>())
					item.IsActive = Model.ProfibusStatusWord.Values[item.Index];
			}
		}
		private void UpdateRefreshTimerState()
		{
			// Polling only while the page is active and ConnectionStatus is 1.
			_refreshTimer.IsEnabled = IsActive && Model.ConnectionStatus.Value == 1;
		}

		/// <param name="sender">Event sender.</param>
		/// <param name="e">Event parameters.</param>
		private async void RefreshTimerElapsed(object sender, EventArgs e)
		{
			try
			{
				// Stopped during the await so ticks cannot overlap; restarted only after the
				// refresh completes.
				_refreshTimer.Stop();
				// Profinet registers are included at most once per second: with 100 ms ticks,
				// roughly every tenth refresh passes HasProfinet, the others pass false.
				if ((DateTime.UtcNow - LastProfinetUpdate).TotalMilliseconds > 1000)
				{
					await _service.RefreshProfibus(HasProfinet);
					LastProfinetUpdate = DateTime.UtcNow;
				}
				else
					await _service.RefreshProfibus(false);
				_refreshTimer.Start();
			}
			catch
			{
				// Any exception leaves the timer stopped; it runs again only when
				// UpdateRefreshTimerState enables it on an activation or connection change.
				_refreshTimer.Stop();
			}
		}

		#endregion Event Handlers
	}
}
