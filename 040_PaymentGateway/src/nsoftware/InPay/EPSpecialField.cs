namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;
	using PaymentGateway;

    /// <summary>
    /// A early-bound transaction's special field element that will be send with the request, see the Special Fields section (page 229) of the Developer's Manual for a list of tokenized special fields.
    /// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
    public class EPSpecialField : Object, System.ICloneable, IDisposable, IDescriptiveProps
    {
        /// <summary>
        /// Cleared to null by Dispose; later use of Name, Value or Clone then throws
        /// NullReferenceException.
        /// </summary>
        private NameValuePair obj = null;

        public EPSpecialField() {
            obj = new NameValuePair();
        }

        /// <summary>
        /// Both parts go straight to the inner pair, which enforces any rules on them.
        /// </summary>
        public EPSpecialField(string name, string value) {
            obj = new NameValuePair(name, value);
        }

        /// <summary>
        /// Shares the given pair, so edits through this wrapper change the entry held in its list.
        /// </summary>
        internal EPSpecialField(NameValuePair obj) {
            this.obj = obj;
        }

        internal NameValuePair Unwrap() {
            return obj;
        }

        /// <summary>
        ///      The value of the special field. This must be preprocessed into a number (as a string) or the string "Y" or a string corresponding to the first letter of the true/false result.  This value should be left null if the transaction request type is something other than TRANSTYPE_PROCESS_EX.
        ///
        /// Use this property to get or set the value.
        /// </summary>
        [DefaultValue("")]
        public string Value {
            get {
                try {
                    return obj.GetValue();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            // Any CodedException raised while storing the value is rethrown as InPayException.
            set {
                try {
                    obj.SetValue(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The name of the special field.
        ///
        /// Use this property to get or set the name.
        /// </summary>
        [DefaultValue("")]
        public string Name {
            get {
                try {
                    return obj.GetName();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
            set {
                try {
                    obj.SetName(value);
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        /// Disposes the pair only if it implements IDisposable, then clears the reference; calling
        /// Dispose twice is harmless.
        /// </summary>
        public void Dispose() {
            if (obj != null && obj is IDisposable) {
                ((IDisposable)(object)obj).Dispose();
            }
            obj = null;
        }

        public object Clone() {
            // Duplicates the pair so the clone can be edited without changing the original
            // element.
            return new EPSpecialField((NameValuePair) obj.Duplicate());
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public string[] GetDescriptiveProps() {
            if (obj is IDescriptiveProps) return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
            else return new string[0];
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public bool GetShouldSerialize() {
            if (obj is IDescriptiveProps) return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
            else return false;
        }
    }
}
