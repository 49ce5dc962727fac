/*
 * Wraps a ProtocolEngine card check: card number, expiry and track data are set on the engine,
 * Execute runs its validation, and the getters read back card type and check results. Validation
 * errors are rethrown while ExceptionsOnValidate is true, which is the default, and otherwise
 * handed to RaiseError. FireError passes errors to the listener supplied at construction.
 */
namespace PaymentGateway {
    using System;

    internal sealed class PaymentSession : ITimeoutProvider {

        private IErrorListener listener;
        private bool exceptionsOnValidate;
        private ProtocolEngine engine = new ProtocolEngine();
        /// <summary>
        /// The listener is kept only when the object implements IErrorListener; otherwise FireError
        /// drops errors. A CodedException from Initialize is ignored here.
        /// </summary>
        public PaymentSession(Object listenerObject, Object owner) : base(owner) {
            if (listenerObject is IErrorListener) {
                listener = (IErrorListener)listenerObject;
            }
            try{ Initialize();
            }catch(CodedException){
            }
        }
        public override void FireError(int code, string description) {
            if (listener != null) listener.FireError(code, description);
        }
        /// <summary>
        /// Resets the engine and restores ExceptionsOnValidate to true.
        /// </summary>
        public void Initialize(){ engine.Reset();
            exceptionsOnValidate = true;
        }
        public void Execute(){ try {
                engine.ValidateCard();
            } catch (CodedException ex) {
                if (exceptionsOnValidate) throw new CodedException((Exception)ex);
                RaiseError(ex);
            }
        }
        public int GetCardType() { return engine.GetCardType(); }
        public String GetCardTypeDescription() { return engine.GetCardTypeDescription(); }
        public bool IsDigitCheckPassed() { return engine.IsDigitCheckPassed(); }
        public bool IsDateCheckPassed() { return engine.IsDateCheckPassed(); }
        public int GetTrackType() { return engine.GetTrackType(); }
        public String GetCardNumber() { return engine.GetCardNumber(); }
        public int GetExpMonth() { return engine.GetExpMonth(); }
        public int GetExpYear() { return engine.GetExpYear(); }
        public String GetTrackData() { return engine.GetTrackData(); }
        public void SetCardNumber(String value) { engine.SetCardNumber(value); }
        public void SetExpMonth(int value) { engine.SetExpMonth(value); }
        public void SetExpYear(int value) { engine.SetExpYear(value); }
        public void SetTrackData(String value) { engine.SetTrackData(value); }
        /// <summary>
        /// NameOnCard is read-only here, so setting it falls through to the base.
        /// ExceptionsOnValidate reads as "True" or "False" and is set from the parameter's boolean.
        /// </summary>
        protected internal override String ResolveField(IParameterSource parameter) {
            if (parameter.HasName("NameOnCard")) {
                if (parameter.IsQuery()) return engine.GetNameOnCard();
            } else if (parameter.HasName("ExceptionsOnValidate")) {
                if (parameter.IsQuery()) return exceptionsOnValidate ? "True" : "False";
                exceptionsOnValidate = parameter.GetBool();
                return "";
            }
            return base.ResolveField(parameter);
        }
    }
}
