namespace PaymentGateway {
    using System;

    internal sealed class PaymentSession : ITimeoutProvider {

        private IErrorListener listener;
        private bool exceptionsOnValidate;
        private ProtocolEngine engine = new ProtocolEngine();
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
        public void Initialize(){ engine.E();
            exceptionsOnValidate = true;
        }
        public void Execute(){ try {
                engine.nx();
            } catch (CodedException ex) {
                if (exceptionsOnValidate) throw new CodedException((Exception)ex);
                T(ex);
            }
        }
        public int ReadCode() { return engine.u(); }
        public String ReadText() { return engine.i(); }
        public bool IsReady() { return engine.W(); }
        public bool CanRetry() { return engine.K(); }
        public int ReadSize() { return engine.Q(); }
        public String ReadName() { return engine.M(); }
        public int ReadCount() { return engine.d(); }
        public int ReadLength() { return engine.G(); }
        public String ReadValue() { return engine.F(); }
        public void WriteText(String value) { engine.F(value); }
        public void WriteSize(int value) { engine.b(value); }
        public void WriteOffset(int value) { engine.d(value); }
        public void WriteName(String value) { engine.K(value); }
        protected internal override String ResolveField(IParameterSource parameter) {
            if (parameter.V("NameOnCard")) {
                if (parameter.i()) return engine.y();
            } else if (parameter.V("ExceptionsOnValidate")) {
                if (parameter.i()) return exceptionsOnValidate ? "True" : "False";
                exceptionsOnValidate = parameter.t();
                return "";
            }
            return base.ResolveField(parameter);
        }
    }
}
