/*
 * Drives a live oscilloscope view. A background loop samples the visible channels once every
 * SamplingRate milliseconds, and a 60 Hz dispatcher timer turns the collected samples into each
 * channel's ring-buffer trace. Channels move between AvailableChannels and VisibleChannels through
 * commands: adding one resets its buffer to TimeBase slots and subscribes its data object with the
 * service, and removing one unsubscribes it. The sampling loop and the render timer share
 * _refreshIndex and each channel's lock-guarded measurement list. Channel boundaries are
 * recomputed from the model whenever its product data, nominal current or position maximum raise
 * PropertyChanged.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using item.FenriVo.Models.DataObjects;
using item.FenriVo.Models.SidebarItems;
using item.FenriVo.Services;
using item.FenriVo.Translation;
using TriniDat.AFW.Shared;
using TriniDat.AFW.Wpf;

using Model = item.FenriVo.Models.SidebarItems.Oscilloscope;

namespace item.FenriVo.Wpf.ViewModels.SidebarItems
{
	public class Oscilloscope : SidebarItem
	{
		/// <summary>
		/// These commands are resolved once and shared by every instance; InitializeCommandBindings
		/// attaches this instance's handlers to them.
		/// </summary>
		private static readonly ICommand StartOscilloscopeCommand = ViewModel<object>.GetResource<ICommand>("StartOscilloscopeCommand");

		private static readonly ICommand StopOscilloscopeCommand = ViewModel<object>.GetResource<ICommand>("StopOscilloscopeCommand");

		private static readonly ICommand RemoveChannelCommand = ViewModel<object>.GetResource<ICommand>("RemoveChannelCommand");

		private static readonly ICommand AddChannelCommand = ViewModel<object>.GetResource<ICommand>("AddChannelCommand");

		private bool _hasMaximumChannels;

		private bool _isRunning;

		private Channel _selectedChannel;

		private int _samplingRate;

		private int _timeBase;

		/// <summary>
		/// Ticks on the UI thread about every 16.7 ms (1/60 s) and pushes the sampled data of each
		/// visible channel into its bound Data.
		/// </summary>
		private DispatcherTimer _renderTimer;

		private bool _isRendering;

		private bool _isRefreshing;

		/// <summary>
		/// Ring-buffer position that the sampling loop advances once per sampling period and wraps
		/// at TimeBase; the render tick reads it without a lock.
		/// </summary>
		private int _refreshIndex;

		private IServiceInterface _service;

		public bool HasMaximumChannels
		{
			get { return _hasMaximumChannels; }
			private set
			{
				_hasMaximumChannels = value;
				OnPropertyChanged(() => HasMaximumChannels);
			}
		}

		public bool IsRunning
		{
			get { return _isRunning; }
			private set
			{
				_isRunning = value;
				OnPropertyChanged(() => IsRunning);
			}
		}

		public Channel SelectedChannel
		{
			get { return _selectedChannel; }
			set
			{
				_selectedChannel = value;
				OnPropertyChanged(() => SelectedChannel);
			}
		}

		public ObservableCollection<Channel> AvailableChannels { get; private set; }

		public ObservableCollection<Channel> VisibleChannels { get; private set; }

		public int SamplingRate
		{
			get { return _samplingRate; }
			set
			{
				_samplingRate = value;
				OnPropertyChanged(() => SamplingRate);
			}
		}

		public int TimeBase
		{
			get { return _timeBase; }
			set
			{
				_timeBase = value;
				OnPropertyChanged(() => TimeBase);
			}
		}

		public Model Model => (Model)base.Model;

		public Oscilloscope(IServiceInterface service)
			: base(service.GetOscilloscope())
		{
			VisibleChannels = new ObservableCollection<Channel>();

			Title = new TranslatedString("Title_Oscilloscope");
			Model.NominalCurrent.PropertyChanged += OnModelChanged;
			Model.ProductData.PropertyChanged += OnModelChanged;
			Model.PositionAreaMaximum.PropertyChanged += OnModelChanged;

			// The service must be stored before InitializeChannels runs, because every channel is
			// constructed with _service.
			_service = service;

			InitializeCommandBindings();
			// Channels must exist before SetInitialChannels, which searches AvailableChannels by
			// key.
			InitializeChannels();
			SetInitialChannels();

			// With these defaults, samples are 10 ms apart and the buffer has 100 slots, so one
			// full sweep spans about 10 × 100 = 1000 ms.
			SamplingRate = 10;
			TimeBase = 100;

			_renderTimer = new DispatcherTimer();
			_renderTimer.Tick += OnRenderTimerElapsed;
			_renderTimer.Interval = TimeSpan.FromSeconds(1d / 60d);
		}

		private void InitializeChannels()
		{
			// Rotation ranges are ±1.1 × the motor's maximal speed, so a speed of 3000 gives
			// -3300..3300; with no motor the null result falls back to 0..1. The cast on the
			// DigitalInputs analog channel selects the constructor that takes no unit.
			AvailableChannels = new ObservableCollection<Channel>
			{
				new AnalogChannel(_service, Model.TargetRotation, "Channel_TargetRotation") { Minimum = (x) => x.ProductData.Motor?.MaximalSpeed * -1.1 ?? 0d, Maximum = (x) => x.ProductData.Motor?.MaximalSpeed * 1.1 ?? 1d, Color = Brushes.Blue, Gain = 100d },
				new AnalogChannel(_service, Model.CurrentRotation, "Channel_CurrentRotation") { Minimum = (x) => x.ProductData.Motor?.MaximalSpeed * -1.1 ?? 0d, Maximum = (x) => x.ProductData.Motor?.MaximalSpeed * 1.1 ?? 1d, Color = Brushes.Orange, Gain = 100d },
				new AnalogChannel(_service, Model.TargetTorque, "Channel_TargetTorque") { Minimum = (x) => -100d, Maximum = (x) => 100d, Color = Brushes.Magenta, Gain = 0.05d },
				new AnalogChannel(_service, Model.CurrentTorque, "Channel_CurrentTorque") { Minimum = (x) => -100d, Maximum = (x) => 100d, Color = Brushes.Red, Gain = 0.05d },
				new AnalogChannel(_service, Model.TargetPosition, "Channel_TargetPosition") { Minimum = (x) => 0d, Maximum = (x) => x.PositionAreaMaximum.Value, Color = Brushes.Green, Gain = 100d },
				new AnalogChannel(_service, Model.CurrentPosition, "Channel_CurrentPosition") { Minimum = (x) => 0d, Maximum = (x) => x.PositionAreaMaximum.Value, Color = Brushes.Cyan, Gain = 100d },
				new AnalogChannel(_service, Model.ContouringError, "Channel_ContouringError") { Minimum = (x) => 0d, Maximum = (x) => 1d, Color = Brushes.Goldenrod, Gain = 0.5d },

				new DigitalChannel(_service, Model.DigitalInputs, 1, "Channel_DigitalIn0") { Key = "Channel_DigitalIn0", Color = Brushes.Tomato, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 2, "Channel_DigitalIn1") { Key = "Channel_DigitalIn1", Color = Brushes.DodgerBlue, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 3, "Channel_DigitalIn2") { Key = "Channel_DigitalIn2", Color = Brushes.OliveDrab, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 4, "Channel_DigitalIn3") { Key = "Channel_DigitalIn3", Color = Brushes.Chocolate, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 5, "Channel_DigitalIn4") { Key = "Channel_DigitalIn4", Color = Brushes.DarkSlateGray, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 6, "Channel_DigitalIn5") { Key = "Channel_DigitalIn5", Color = Brushes.SlateBlue, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 7, "Channel_DigitalIn6") { Key = "Channel_DigitalIn6", Color = Brushes.DarkOrchid, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 8, "Channel_DigitalIn7") { Key = "Channel_DigitalIn7", Color = Brushes.DarkOrange, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 9, "Channel_DigitalIn8") { Key = "Channel_DigitalIn8", Color = Brushes.SeaGreen, Gain = 0.25d },
				new DigitalChannel(_service, Model.DigitalInputs, 10, "Channel_DigitalIn9") { Key = "Channel_DigitalIn9", Color = Brushes.Indigo, Gain = 0.25d },

				new AnalogChannel(_service, (DataObject)Model.DigitalInputs, "Channel_DigitalIn") { Minimum = (x) => 0d, Maximum = (x) => 10000000d, Color = Brushes.ForestGreen, Gain = 0.5d },

				new AnalogChannel(_service, Model.AnalogIn0, "Channel_AnalogIn0") { Minimum = (x) => -30d, Maximum = (x) => 30d, Color = Brushes.Gold, Gain = 0.5d },
				new AnalogChannel(_service, Model.AnalogIn1, "Channel_AnalogIn1") { Minimum = (x) => -30d, Maximum = (x) => 30d, Color = Brushes.MidnightBlue, Gain = 0.5d },
				new AnalogChannel(_service, Model.AnalogIn2, "Channel_AnalogIn2") { Minimum = (x) => -30d, Maximum = (x) => 30d, Color = Brushes.DarkMagenta, Gain = 0.5d }
			};

			// Runs after the whole list is built so that every channel gets its Minimum and
			// Maximum evaluated once before display.
			RefreshChannelBoundaries();
		}

		private void SetInitialChannels()
		{
			// First throws if no channel has this key. AddSelectedChannel then moves the selection
			// into VisibleChannels.
			SelectedChannel = AvailableChannels.First(x => x.Name.Key == "Channel_TargetRotation");
			AddSelectedChannel();

			SelectedChannel = AvailableChannels.First(x => x.Name.Key == "Channel_CurrentRotation");
			AddSelectedChannel();

			// Clearing the selection disables AddChannelCommand until the user picks another
			// channel.
			SelectedChannel = null;
		}

		private void InitializeCommandBindings()
		{
			CommandHandler.Register<Channel>(RemoveChannelCommand, RemoveChannel);
			CommandHandler.Register(AddChannelCommand, CanAddSelectedChannel, AddSelectedChannel);
			CommandHandler.Register(StartOscilloscopeCommand, StartOscilloscope);
			CommandHandler.Register(StopOscilloscopeCommand, StopOscilloscope);
		}

		/// <summary>
		/// The channel is appended to the end of AvailableChannels, so its position in that list
		/// can change after a remove.
		/// </summary>
		private void RemoveChannel(Channel channel)
		{
			VisibleChannels.Remove(channel);
			AvailableChannels.Add(channel);
			UpdateMaximumChannels();
			channel.OnChannelRemoved();
		}

		private bool CanAddSelectedChannel()
		{
			return SelectedChannel != null;
		}

		private void AddSelectedChannel()
		{
			if (SelectedChannel == null)
				return;

			var channel = SelectedChannel;
			// The buffer is resized to the current TimeBase before the channel becomes visible, so
			// rendering never sees a buffer of another size.
			channel.ResetData(TimeBase);
			channel.OnChannelAdded();
			VisibleChannels.Add(channel);
			AvailableChannels.Remove(channel);
			UpdateMaximumChannels();
		}

		private void UpdateMaximumChannels()
		{
			// Ten visible channels set the flag for binding; AddSelectedChannel itself does not
			// consult it.
			HasMaximumChannels = VisibleChannels.Count >= 10;
		}

		private void RefreshChannelBoundaries()
		{
			foreach (var channel in AvailableChannels.Concat(VisibleChannels))
			{
				channel.RefreshBoundaries(Model);
			}
		}

		/// <summary>
		/// Runs on a thread-pool thread and checks the clock in a tight loop until IsRunning turns
		/// false. Each time SamplingRate ms have passed it advances _refreshIndex; with TimeBase
		/// 100 the index goes 98, 99, 0. The refresh call is not awaited.
		/// </summary>
		private void ProcessRefreshLoop()
		{
			var startTime = DateTime.Now;

			while (IsRunning)
			{
				var currentTime = DateTime.Now;
				
				if ((currentTime - startTime).TotalMilliseconds >= SamplingRate)
				{
					startTime = currentTime;

					_refreshIndex++;
					if (_refreshIndex >= TimeBase)
					{
						_refreshIndex = 0;
					}

					RefreshChannelValues();
				}
			}
		}

		/// <summary>
		/// If the previous batch of reads is still pending, this call returns at once, so slow
		/// reads skip sampling periods instead of queuing up. All visible channels are read
		/// concurrently.
		/// </summary>
		private async Task RefreshChannelValues()
		{
			if (_isRefreshing)
				return;

			try
			{
				_isRefreshing = true;

				await Task.WhenAll(VisibleChannels.Select(x => x.RefreshValue()).ToArray());
			}
			finally
			{
				_isRefreshing = false;
			}
		}

		private void OnRenderTimerElapsed(object sender, EventArgs e)
		{
			// Prevents a tick from starting while an earlier render is still in progress.
			if (_isRendering)
				return;

			try
			{
				_isRendering = true;

				VisibleChannels.Do(x =>
				{
					x.RenderValue(_refreshIndex, SamplingRate);
				});
			}
			finally
			{
				_isRendering = false;
			}
		}

		protected override void OnPropertyChanged(PropertyName property)
		{
			base.OnPropertyChanged(property);
		}

		private void OnModelChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			// Restricts the refresh to the three model objects subscribed in the constructor.
			if (sender == Model.ProductData || sender == Model.NominalCurrent || sender == Model.PositionAreaMaximum)
			{
				RefreshChannelBoundaries();
			}
		}

		private void StartOscilloscope()
		{
			if (IsRunning)
				return;

			// Clears every visible buffer so each run starts an empty sweep at index 0.
			VisibleChannels.Do(x =>
			{
				x.ResetData(TimeBase);
			});

			// Set before Task.Run so the loop's while condition is already true when it starts.
			IsRunning = true;

			_refreshIndex = 0;
			Task.Run(() =>
			{
				ProcessRefreshLoop();
			});

			_renderTimer.Start();
		}

		private void StopOscilloscope()
		{
			// Clearing IsRunning makes ProcessRefreshLoop exit on its next check.
			IsRunning = false;

			_renderTimer.Stop();
		}

		protected override void Dispose(bool isDisposing)
		{
			if (isDisposing)
			{
				Model.NominalCurrent.PropertyChanged -= OnModelChanged;
				Model.ProductData.PropertyChanged -= OnModelChanged;
				Model.PositionAreaMaximum.PropertyChanged -= OnModelChanged;

				StopOscilloscope();
			}

			// Runs even when isDisposing is false, so the sampling loop stops in either case.
			IsRunning = false;

			base.Dispose(isDisposing);
		}

		/// <summary>
		/// Each channel holds a ring buffer of TimeBase slots and a lock-protected list of
		/// timestamped measurements. RefreshValue appends to the list from the sampling side, and
		/// RenderValue drains it into the buffer on the UI thread.
		/// </summary>
		public abstract class Channel : ViewModel
		{
			public abstract DataObject DataObject { get; }

			internal abstract void RefreshBoundaries(Model model);

			protected abstract Task<double> GetCurrentValue();
			internal abstract void OnChannelAdded();
			internal abstract void OnChannelRemoved();

			private double _minimumValue;
			private double _maximumValue;
			private string _average;
			private ObservableCollection<double?> _data;
			private string _unit;
			private double _offset;
			private double _gain;

			private IList<Measurement> _measurements;
			private ValueArray _values;

			private DateTime _lastRenderTime;
			private int _lastIndex;

			public double MinimumValue
			{
				get { return _minimumValue; }
				protected set
				{
					_minimumValue = value;
					OnPropertyChanged(() => MinimumValue);
				}
			}

			public double MaximumValue
			{
				get { return _maximumValue; }
				protected set
				{
					_maximumValue = value;
					OnPropertyChanged(() => MaximumValue);
				}
			}

			public string Average
			{
				get { return _average; }
				protected set
				{
					_average = value;
					OnPropertyChanged(() => Average);
				}
			}

			public ObservableCollection<double?> Data
			{
				get { return _data; }
				private set
				{
					_data = value;
					OnPropertyChanged(() => Data);
				}
			}

			/// <summary>
			/// Write-only; setting it replaces Name with a new TranslatedString for the key.
			/// </summary>
			public string Key
			{
				set { Name = new TranslatedString(value); }
			}

			public TranslatedString Name { get; private set; }

			public string Unit
			{
				get { return _unit; }
				set
				{
					_unit = value;
					OnPropertyChanged(() => Unit);
				}
			}

			public Brush Color { get; internal set; }

			public double Offset
			{
				get { return _offset; }
				set
				{
					_offset = value;
					OnPropertyChanged(() => Offset);
				}
			}

			public double Gain
			{
				get { return _gain; }
				set
				{
					_gain = value;
					OnPropertyChanged(() => Gain);
				}
			}

			internal Channel(string key, string unit)
			{
				Name = new TranslatedString(key);

				if (!String.IsNullOrEmpty(unit))
				{
					// A unit such as "V" is shown as "[V]".
					Unit = $"[{unit}]";
				}

				// Starts with a 10-slot buffer; AddSelectedChannel later resizes it to TimeBase.
				ResetCompletely();
			}

			object _syncRoot = new object();
			internal async Task RefreshValue()
			{
				// The value is read outside the lock so that a slow read does not block rendering.
				// Its timestamp is taken after the read completes.
				var newValue = await GetCurrentValue();

				lock (_syncRoot)
				{
					_measurements.Add(new Measurement(newValue, DateTime.Now));
				}
			}

			internal void RenderValue(int currentIndex, int samplingRate)
			{
				int valueCount;
				List<Measurement> measurements;

				lock (_syncRoot)
				{
					valueCount = _values.Length;
					// Measurements are drained newest first under the lock, so samples added from
					// here on go to the next frame.
					measurements = _measurements.OrderByDescending(x => x.Time).ToList();
					_measurements.Clear();
				}

				// Number of slots the loop advanced since the last render, corrected for
				// wraparound. With 100 slots, last index 98 and current index 3, -95 becomes 5.
				var delay = currentIndex - _lastIndex;
				if (delay < 0)
				{
					delay += valueCount;
				}

				_lastIndex = currentIndex;

				// Blanks the slots just passed, from currentIndex back to currentIndex - delay +
				// 1, before new values are placed.
				for (var i = 0; i < delay; i++)
				{
					_values[currentIndex - i] = null;
				}

				// A measurement's age in sampling periods decides its slot; with 10 ms sampling, a
				// 23 ms old value gives frameCount 2 and lands two slots behind currentIndex.
				// Because the list is newest first, the first one aged delay frames or more ends
				// the loop.
				foreach (var measurement in measurements.Take(valueCount))
				{
					var frameCount = GetFrameCount(DateTime.Now, measurement.Time, samplingRate);
					if (frameCount >= delay)
					{
						break;
					}

					_values[currentIndex - frameCount] = measurement.Value;
				}

				// The scan covers one lap after currentIndex; indexes past Length wrap through
				// ValueArray.
				var last = currentIndex + valueCount;
				var start = 0;
				var end = currentIndex + 1;

				// Each search restarts at the end of the previous gap, so neighbouring gaps that
				// share an endpoint are all filled.
				while (FindGap(_values, end, last, out start, out end))
				{
					InterpolateValues(_values, start, end);
				}

				// The blank slot just ahead of the newest value separates it from the oldest value
				// in the drawn trace.
				_values[currentIndex + 1] = null;

				// A fresh collection is assigned every frame so that the binding sees a new Data
				// reference.
				Data = new ObservableCollection<double?>(_values);
			}

			internal void ResetData(int valueCount)
			{
				// Locked because the sampling loop may be appending to _measurements at the same
				// time.
				lock (_syncRoot)
				{
					_measurements = new List<Measurement>(valueCount);
					_values = new ValueArray(valueCount);
					_lastRenderTime = DateTime.Now;
					_lastIndex = 0;

					Data = new ObservableCollection<double?>(_values);
				}
			}

			internal void ResetCompletely()
			{
				ResetData(10);

				Offset = 0d;
				Gain = 1d;
			}

			private int GetFrameCount(DateTime currentTime, DateTime lastTime, int samplingRate)
			{
				var elapsedTime = (currentTime - lastTime).TotalMilliseconds;

				// Integer truncation: 29 ms at a 10 ms rate gives 2 frames.
				return (int)(elapsedTime / samplingRate);
			}

			/// <summary>
			/// Finds a value, then one or more nulls, then the next value. start is the last value
			/// before the nulls and end is the first value after them; for [5, null, null, 8] from
			/// index 0 this gives start 0 and end 3. Returns false if no closing value occurs
			/// before max.
			/// </summary>
			private bool FindGap(ValueArray values, int index, int max, out int start, out int end)
			{
				var gapFound = false;
				var valueFound = false;

				start = 0;
				end = 0;

				for (; index < max; index++)
				{
					if (values[index].HasValue)
					{
						if (valueFound)
						{
							end = index;

							return true;
						}

						start = index;
						gapFound = true;
					}
					else if (gapFound)
					{
						valueFound = true;
					}
				}

				return false;
			}

			/// <summary>
			/// Linear blend between the two endpoints: with 5 at start, 8 at end and distance 3,
			/// slot 1 becomes 6 and slot 2 becomes 7.
			/// </summary>
			private void InterpolateValues(ValueArray values, int start, int end)
			{
				var startValue = values[start].Value;
				var endValue = values[end].Value;
				var distance = end - start;
				var multiplier = 1d / distance;

				for (var i = 1; i < distance; i++)
				{
					values[start + i] = multiplier * startValue * (distance - i) + multiplier * endValue * i;
				}
			}
		}

		/// <summary>
		/// Range comes from the Minimum and Maximum delegates, evaluated against the model on each
		/// boundary refresh.
		/// </summary>
		public class AnalogChannel : Channel
		{
			private IServiceInterface _service;
			private DataObject _dataObject;

			public Func<Model, double> Minimum { get; set; }

			public Func<Model, double> Maximum { get; set; }

			public override DataObject DataObject => _dataObject;

			/// <summary>
			/// Overloads are chosen by the argument's static type: DoubleData supplies its unit,
			/// and any other DataObject gets none.
			/// </summary>
			internal AnalogChannel(IServiceInterface service, DoubleData dataObject, string Name)
				: base(Name, dataObject.Unit)
			{
				_dataObject = dataObject;
				_service = service;
			}

			internal AnalogChannel(IServiceInterface service, DataObject dataObject, string Name)
				: base(Name, String.Empty)
			{
				_dataObject = dataObject;
				_service = service;
			}

			internal override void RefreshBoundaries(Model model)
			{
				MinimumValue = Minimum(model);
				MaximumValue = Maximum(model);

				// Midpoint formatted with no decimals: -30 and 30 give "0", and 0 and 10000000
				// give "5000000".
				Average = ((MinimumValue + MaximumValue) / 2d).ToString("#0");

				// The check is for the exact type, so a subclass of DoubleData does not match and
				// keeps its existing Unit.
				if (_dataObject.GetType() == typeof(DoubleData) &&
					!String.IsNullOrEmpty((_dataObject as DoubleData).Unit))
				{
					Unit = $"[{(_dataObject as DoubleData).Unit}]";
				}
			}

			protected override Task<double> GetCurrentValue()
			{
				return _service.GetDoubleValueForOscilloscope(_dataObject);
			}

			internal override void OnChannelAdded()
			{
				_service.Subscribe(DataObject, 50, true);
			}

			internal override void OnChannelRemoved()
			{
				_service.Unsubscribe(DataObject);
			}
		}

		public class DigitalChannel : Channel
		{
			private IServiceInterface _service;
			private DataObject _dataObject;
			private int _dataBit;

			public override DataObject DataObject => _dataObject;

			internal DigitalChannel(IServiceInterface service, DataObject dataObject, int dataBit, string Name)
				: base(Name, String.Empty)
			{
				_dataObject = dataObject;
				_dataBit = dataBit;
				_service = service;
			}

			internal override void RefreshBoundaries(Model model)
			{
				// Digital channels always span 0..1, and the midpoint label is the fixed string
				// "0,5".
				MinimumValue = 0d;
				MaximumValue = 1d;
				Average = "0,5";
			}

			protected override async Task<double> GetCurrentValue()
			{
				var value = (uint)await _service.GetUintValueForOscilloscope(_dataObject);
				
				// Shift binds tighter than &, so the mask is 1 << _dataBit. Bit 3 gives mask 8;
				// the value 10 (binary 1010) ANDed with 8 is nonzero, so the result is 1.
				return (value & 1 << _dataBit) == 0 ? 0 : 1;
			}

			internal override void OnChannelAdded()
			{
				_service.Subscribe(DataObject, 50, true);
			}

			internal override void OnChannelRemoved()
			{
				_service.Unsubscribe(DataObject);
			}
		}

		/// <summary>
		/// Immutable pair of a sampled value and the time it was read, used to place the value in
		/// the ring buffer.
		/// </summary>
		public struct Measurement
		{
			public readonly double Value;
			public readonly DateTime Time;

			public Measurement(double value, DateTime time)
			{
				Value = value;
				Time = time;
			}
		}

		/// <summary>
		/// Fixed-size array of nullable samples whose indexer accepts any int and wraps it into
		/// range, so callers can step past either end during a sweep.
		/// </summary>
		public class ValueArray : IEnumerable<double?>
		{
			private double?[] _values;

			public int Length => _values.Length;

			public ValueArray(int count)
			{
				_values = new double?[count];
			}

			public double? this[int index]
			{
				get { return _values[GetValidIndex(index)]; }
				set { _values[GetValidIndex(index)] = value; }
			}
			
			private int GetValidIndex(int index)
			{
				// C# % keeps the sign of the dividend, so negatives need the correction below.
				// With length 100, 103 maps to 3 and -2 maps to 98.
				index %= _values.Length;

				if (index < 0)
				{
					index += _values.Length;
				}

				return index;
			}

			public IEnumerator<double?> GetEnumerator()
			{
				return _values.Cast<double?>().GetEnumerator();
			}

			System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
			{
				return GetEnumerator();
			}
		}
	}
}
