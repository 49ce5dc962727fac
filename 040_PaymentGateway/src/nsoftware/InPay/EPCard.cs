namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;
	using PaymentGateway;

    /// <summary>
    /// 	An early-bound credit card object that will be processed.
    /// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
    public class EPCard : Object, System.ICloneable, IDisposable, IDescriptiveProps
    {
        /// <summary>
        /// Holds the card data; Dispose sets it to null, and later property access then throws
        /// NullReferenceException.
        /// </summary>
        private CardData obj = null;

        public EPCard() {
            obj = new CardData();
        }

        /// <summary>
        /// The card number and expiry pass straight to CardData, which checks them; any error there
        /// is not rethrown as InPayException.
        /// </summary>
        public EPCard(string cardNumber, int expMonth, int expYear) {
            obj = new CardData(cardNumber, expMonth, expYear);
        }

        public EPCard(string cardNumber, int expMonth, int expYear, string CVVData) {
            obj = new CardData(cardNumber, expMonth, expYear, CVVData);
        }

        /// <summary>
        /// Shares the given CardData, so edits made through the wrapper change the stored list
        /// entry.
        /// </summary>
        internal EPCard(CardData obj) {
            this.obj = obj;
        }

        internal CardData Unwrap() {
            return obj;
        }

        /// <summary>
        ///      This value is only required if the card is an Amex processed through Vital, FDC,. Placing the merchant's processed id in the Aggregate field will push the transaction as an aggregate transaction.
        ///
        /// Use this property to get or set the aggregate string.
        /// </summary>
        [DefaultValue("")]
        public string Aggregate {
            get {
                try {
                    return obj.GetAggregate();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetAggregate(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The type of credit card.  If left as ctUnknown (0) then CreditCard.SetCardNumber() should be used to set this field.
        ///
        /// Use this property to get or set the cardtype.
        /// </summary>
        [DefaultValue(TCardTypes.ctUnknown)] 
        public TCardTypes CardType {
            // Stored as an int and cast to the enum, so values outside TCardTypes can still come
            // back unchanged.
            get {
                try {
                    return (TCardTypes)(obj.GetCardType());
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    // The enum is stored as its int value; CardData decides whether out-of-range
                    // values are accepted.
                    obj.SetCardType((int) value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The credit card's CVV (CVC, CSC) data.
        ///
        /// Use this property to get or set the cvvdata.
        /// </summary>
        [DefaultValue("")]
        public string CVVData {
            get {
                try {
                    return obj.GetCvvData();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetCvvData(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The presence and location of the credit card's CVV (CVC, CSC) data.
        ///
        /// Use this property to get or set the cvvpresence.
        /// </summary>
        [DefaultValue(CCCVVPresences.cvpNotProvided)] 
        public CCCVVPresences CVVPresence {
            get {
                try {
                    // Same int-to-enum conversion as CardType; undefined values are not rejected
                    // here.
                    return (CCCVVPresences)(obj.GetCvvPresence());
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetCvvPresence((int) value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The expiration month of the credit card (1-12).
        ///
        /// Use this property to get or set the expmonth.
        /// </summary>
        [DefaultValue(1)]
        public int ExpMonth {
            get {
                try {
                    return obj.GetExpMonth();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    // The month and year ranges stated in the doc comments are enforced, if at
                    // all, by CardData; a CodedException from it surfaces as InPayException.
                    obj.SetExpMonth(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The expiration year of the credit card (1990-2999).
        ///
        /// Use this property to get or set the expyear.
        /// </summary>
        [DefaultValue(2000)]
        public int ExpYear {
            get {
                try {
                    return obj.GetExpYear();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetExpYear(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The credit card number.
        ///
        /// Use this property to get or set the number.
        /// </summary>
        [DefaultValue("")]
        public string Number {
            get {
                try {
                    return obj.GetNumber();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetNumber(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        /// Disposes CardData only if it implements IDisposable, then drops it; repeated calls do
        /// nothing.
        /// </summary>
        public void Dispose() {
            if (obj != null && obj is IDisposable) {
                ((IDisposable)obj).Dispose();
            }
            obj = null;
        }

        public object Clone() {
            // Duplicates the card data so the clone is independent of the original.
            return new EPCard((CardData) obj.Clone());
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public string[] GetDescriptiveProps() {
            if (obj is IDescriptiveProps) return ((IDescriptiveProps) obj).GetDescriptiveProps();
            else return new string[0];
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public bool GetShouldSerialize() {
            if (obj is IDescriptiveProps) return ((IDescriptiveProps) obj).GetShouldSerialize();
            else return false;
        }
    }
}
