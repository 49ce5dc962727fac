/*
 * Exposes a payment card's number, expiry month and year, CVV data and presence, magnetic stripe
 * and entry source as properties. Every get and set forwards to one CardCore held in obj, so the
 * wrapper keeps no card state of its own. Any CodedException raised by the core is rethrown as an
 * InPayException, giving callers a single exception type. Enum-typed properties cross to the core
 * as ints and are cast back on read. Internal code can wrap an existing core and read it back
 * through Unwrap.
 */
namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;

	using PaymentGateway;

	[TypeConverter(typeof(ExpandableObjectConverter))]
	public class CCCard : ICloneable, IDisposable, IDescriptiveProps {
		/// <summary>
		/// Set by every public constructor and cleared by Dispose; each property reads and writes
		/// straight through it.
		/// </summary>
		private CardCore obj = null;
		public CCCard() {
			obj = new CardCore();
		}

		public CCCard(string number, int expMonth, int expYear) {
			obj = new CardCore(number, expMonth, expYear);
		}

		/// <summary>
		/// The entry source enum reaches the core as its int value, the same conversion the
		/// EntryDataSource property uses.
		/// </summary>
		public CCCard(string magneticStripe, EntryDataSources entryDataSource) {
			obj = new CardCore(magneticStripe, (int)entryDataSource);
		}

		/* Used for internal wrapping */
		internal CCCard(CardCore obj) {
			// Takes the given core as is without copying it, so changes made through this wrapper
			// are seen by anything else holding that core.
			this.obj = obj;
		}

		/// <summary>
		/// Hands back the live core itself, not a copy.
		/// </summary>
		internal CardCore Unwrap() {
			return obj;
		}

		#region " Properties / Events "
		[DefaultValue("")]
		public string CVVData {
			get {
				try {
					return obj.GetCvvData();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetCvvData(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		/// <summary>
		/// The core stores presence as an int; the getter casts it back, and C# does not check that
		/// the int matches a defined enum member.
		/// </summary>
		[DefaultValue(CCCVVPresences.cvpNotProvided)]
		public CCCVVPresences CVVPresence {
			get {
				try {
					return (CCCVVPresences)obj.GetCvvPresence();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetCvvPresence((int)value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue(EntryDataSources.edsTrack1)]
		public EntryDataSources EntryDataSource {
			get {
				try {
					return (EntryDataSources)obj.GetEntryDataSource();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetEntryDataSource((int)value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue(1)]
		public int ExpMonth {
			get {
				try {
					return obj.GetExpMonth();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetExpMonth(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue(2000)]
		public int ExpYear {
			get {
				try {
					return obj.GetExpYear();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetExpYear(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string MagneticStripe {
			get {
				try {
					return obj.GetMagneticStripe();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetMagneticStripe(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		[DefaultValue("")]
		public string Number {
			get {
				try {
					return obj.GetNumber();
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
			set {
				try {
					obj.SetNumber(value);
				} catch (CodedException smExc) {
					throw new InPayException(smExc);
				}
			}
		}
		#endregion

		#region " Methods "

		/// <summary>
		/// The core is disposed only when it implements IDisposable, but obj is cleared either way;
		/// a second call finds obj null and skips disposal.
		/// </summary>
		public void Dispose() {
			if(obj != null && obj is IDisposable) {
				((IDisposable)obj).Dispose();
			}
			obj = null;
		}

		/// <summary>
		/// Wraps whatever the core's Clone returns in a new CCCard, so the result has its own
		/// wrapper object.
		/// </summary>
		public Object Clone() {
			return new CCCard((CardCore)obj.Clone());
		}
		#endregion
		#region " Reflected methods "
		/// <summary>
		/// Both reflected methods defer to the core when it implements IDescriptiveProps; otherwise
		/// they report an empty array or false.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string[] GetDescriptiveProps() {
			if(obj is IDescriptiveProps) {
				return ((IDescriptiveProps)obj).GetDescriptiveProps();
			}
			else return new string[] { };
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool GetShouldSerialize() {
			if(obj is IDescriptiveProps) {
				return ((IDescriptiveProps)obj).GetShouldSerialize();
			}
			else return false;
		}
		#endregion

	} // end CCCard

}
