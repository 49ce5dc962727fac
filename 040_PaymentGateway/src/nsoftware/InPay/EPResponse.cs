namespace nsoftware.InPay {
	using System;
	using System.ComponentModel;
	using PaymentGateway;

    /// <summary>
    ///   The EPResponse type.
    /// </summary>
	[TypeConverter(typeof(ExpandableObjectConverter))]
    public class EPResponse : Object, System.ICloneable, IDisposable, IDescriptiveProps
    {
        /// <summary>
        /// Every property reads through this wrapped object, so after Dispose sets it to null each
        /// getter and Clone throw NullReferenceException rather than InPayException.
        /// </summary>
        private PaymentData obj = null;

        public EPResponse() {
            obj = new PaymentData();
        }

        /// <summary>
        /// Shares the given object rather than copying it, so changes made through either reference
        /// are seen by the other; lists use this to wrap their stored elements.
        /// </summary>
        internal EPResponse(PaymentData obj) {
            this.obj = obj;
        }

        /// <summary>
        /// Hands out the live inner object, not a copy; the lists store this so the wrapper and the
        /// list entry stay the same object.
        /// </summary>
        internal PaymentData Unwrap() {
            return obj;
        }

        /// <summary>
        ///      The approval code sent by the processor.
        ///
        /// Use this property to get the approval code.
        /// </summary>
        [DefaultValue("")]
        public string ApprovalCode {
            // Each getter turns a CodedException from the wrapped object into an InPayException,
            // so callers only need to catch the public exception type; any other exception passes
            // through unchanged.
            get {
                try {
                    return obj.GetApprovalCode();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      Whether the transaction has been approved.
        ///
        /// Use this property to get the approved.
        /// </summary>
        [DefaultValue(false)]
        public bool Approved {
            // The default value in the attribute is false, so design-time serialization omits this
            // property unless it reads true.
            get {
                try {
                    return obj.IsApproved();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The amount approved by the processor for the transaction.
        ///
        /// Use this property to get the approved amount.
        /// </summary>
        [DefaultValue("")]
        public string ApprovedAmount {
            get {
                try {
                    return obj.GetApprovedAmount();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The result of the AVS check, relayed to us by the processor.
        ///
        /// Use this property to get the avsresult.
        /// </summary>
        [DefaultValue("")]
        public string AVSResult {
            get {
                try {
                    return obj.GetAvsResult();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The code value (normally 0).
        ///
        /// Use this property to get the code.
        /// </summary>
        [DefaultValue("")]
        public string Code {
            get {
                try {
                    return obj.GetCode();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The result of the CVV (CVC, CSC) check.
        ///
        /// Use this property to get the cvvresult.
        /// </summary>
        [DefaultValue("")]
        public string CVVResult {
            get {
                try {
                    return obj.GetCvvResult();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The raw response data returned by the server.
        ///
        /// Use this property to get the data.
        /// </summary>
        [DefaultValue("")]
        public string Data {
            get {
                try {
                    return obj.GetData();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The error code.
        ///
        /// Use this property to get the errorcode.
        /// </summary>
        [DefaultValue("")]
        public string ErrorCode {
            get {
                try {
                    return obj.GetErrorCode();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        /// 	 The error text.
        ///
        /// Use this property to get the errortext.
        /// </summary>
        [DefaultValue("")]
        public string ErrorText {
            get {
                try {
                    return obj.GetErrorText();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The transaction's invoice number (if supplied).
        ///
        /// Use this property to get the invoicenumber.
        /// </summary>
        [DefaultValue("")]
        public string InvoiceNumber {
            get {
                try {
                    return obj.GetInvoiceNumber();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The response code from the processor (indicating approval, denial, or processing error), see your processor specific documentation to interpret this code.
        ///
        /// Use this property to get the processorcode.
        /// </summary>
        [DefaultValue("")]
        public string ProcessorCode {
            get {
                try {
                    return obj.GetProcessorCode();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The error description.
        ///
        /// Use this property to get the text.
        /// </summary>
        [DefaultValue("")]
        public string Text {
            get {
                try {
                    return obj.GetText();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        ///      The unique transaction identifier, provided by the InPay server.
        ///
        /// Use this property to get the transactionid.
        /// </summary>
        [DefaultValue("")]
        public string TransactionId {
            get {
                try {
                    return obj.GetTransactionId();
                } catch(CodedException e) {
                    throw new InPayException(e);
                }
            }
        }

        /// <summary>
        /// Disposes the wrapped object only when it implements IDisposable, then drops the
        /// reference either way; a second call does nothing because obj is already null.
        /// </summary>
        public void Dispose() {
            if (obj != null && obj is IDisposable) {
                ((IDisposable)(object)obj).Dispose();
            }
            obj = null;
        }

        /// <summary>
        /// Clones the wrapped object, so the copy does not share state with this instance.
        /// </summary>
        public object Clone() {
            return new EPResponse((PaymentData) obj.Clone());
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public string[] GetDescriptiveProps() {
            // Objects that do not implement IDescriptiveProps report an empty list of names rather
            // than null, so callers can iterate without a null check.
            if (obj is IDescriptiveProps) return ((IDescriptiveProps)(object)obj).GetDescriptiveProps();
            else return new string[0];
        }
        [EditorBrowsable(EditorBrowsableState.Never)] 
        public bool GetShouldSerialize() {
            // Without IDescriptiveProps on the wrapped object, nothing is marked for
            // serialization.
            if (obj is IDescriptiveProps) return ((IDescriptiveProps)(object)obj).GetShouldSerialize();
            else return false;
        }
    }
}
