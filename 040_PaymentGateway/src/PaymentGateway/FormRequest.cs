/*
 * Builds and sends an HTTP form request from a list of name/value form variables, in one of three
 * encodings chosen by SetEncodingMode. These are a URL-encoded body, a multipart/form-data body
 * built through an owned MimeMessage, or a query string appended to the URL. The Send methods go
 * through PerformAction, which allows one action at a time by checking and setting busyAction
 * under the shared SyncObject lock. It clears busyAction afterwards, even on failure. Events
 * raised by the base request are forwarded to the IStatusEvents sink, if the constructor received
 * one.
 */
using System.Threading;

namespace PaymentGateway {	
	internal class FormRequest: HttpRequestBase {

		//Member Settings
		private int busyAction  = 0;							//Private Locking Actions variable
		/// <summary>
		/// Mode 0 is a URL-encoded body, 1 a multipart body, and 2 a query string in the URL.
		/// </summary>
		private int encodingMode = 0;
		//Storage objects
		private ObjectList formVariables = new ObjectList();							//The FormVar collection
		private MimeMessage mimeMessage = null;						//MIMEBuilder object
		
		private IStatusEvents statusEvents = null;					//Pass-thru events object.
///////////////////////////////////////////////////////////////////////////////
		public FormRequest(object eventSink, object owner): base(eventSink, owner) {
			//Assign eventSink as the events object.
			if (eventSink is IStatusEvents) {
				// The MIME message itself gets no event sink, so only this object reports events.
				statusEvents = (IStatusEvents)eventSink;
			}
			mimeMessage = new MimeMessage(null, owner);
			// -1 lifts the part limit so every form variable can become a MIME part.
			mimeMessage.SetMaxParts(-1);
			// The form starts in encoding mode 0 (URL-encoded), with that mode's content type.
			this.SetEncodingMode(0);
		} //FormRequest
///////////////////////////////////////////////////////////////////////////////
		public override void Dispose(bool disposing) {
			if (mimeMessage != null)mimeMessage.Dispose();
			base.Dispose(disposing);
		} //Dispose
///////////////////////////////////////////////////////////////////////////////
		public void AddFormVariable(string name, string value) {
			formVariables.Add(new FormDataPart(name, value));
		} //AddFormVariable
///////////////////////////////////////////////////////////////////////////////
		public void SendUrlEncoded() {
			this.StartAction(0);
		} //SendUrlEncoded
///////////////////////////////////////////////////////////////////////////////
		public void SendQuery() {
			this.StartAction(2);
		} //SendQuery
///////////////////////////////////////////////////////////////////////////////
		public void SendMultipart() {
			this.StartAction(1);
		} //SendMultipart
///////////////////////////////////////////////////////////////////////////////
		private string BuildQueryString() {
			TextBuffer2 text = new TextBuffer2();

			for (int i = 0; i < FormVariableCount(); i++) {
				// Names and values are URL-encoded separately with mode 3, and the value comes
				// from GetContentId. Two variables a=1 and b=2 give "a=1&b=2"; no variables give
				// an empty string.
				text.AppendString(BufferUtil.EncodeForUrl(3, GetFormVariable(i).GetDispositionName()));
				text.AppendChar('=');
				text.AppendString(BufferUtil.EncodeForUrl(3, GetFormVariable(i).GetContentId()));
				if (i < FormVariableCount() - 1) {
					text.AppendChar('&');
				} //if
			} //for

			return text.ToText();
		} //BuildQueryString
///////////////////////////////////////////////////////////////////////////////
		public void StartAction(int action) {
			PerformAction(action);
		} //StartAction
///////////////////////////////////////////////////////////////////////////////
		protected internal override string ResolveField(IParameterSource setting) {
			// Queries of usePlatformURLEncoder always answer "false", and setting it is ignored;
			// any other name goes to the base class.
			if (setting.HasName("usePlatformURLEncoder")) {
				if (setting.IsQuery()) {
					return "false";
				} //if
			} else {
				return base.ResolveField(setting);
			} //if

			return "";
		} //ResolveField
///////////////////////////////////////////////////////////////////////////////
		private void PerformAction(int action) {
			ObjectList parts;
			int index;
			FormDataPart variable;

			// Action 0 only calls InterruptConnection; it takes no lock and leaves busyAction
			// alone.
			if (action == 0) {
				InterruptConnection();
			} else {
				System.Threading.Monitor.Enter(((ChannelState)this).SyncObject);

				try {
					// A second action started while one is running fails with code 143 instead of
					// waiting.
					if (busyAction != 0) {
						throw new CodedException(143, "Busy performing other action.");
					} //if
					
					// The earlier reply is cleared under the lock before the action is marked
					// busy.
					ClearReply();
					busyAction = action;
				} finally {
					System.Threading.Monitor.Exit(((ChannelState)this).SyncObject);
				} //try

				try {
					// Action 2 empties the form variables and the MIME parts, runs request type 4,
					// then puts the encoding back to mode 0.
					if (action == 2) {
						formVariables.Clear();
						mimeMessage.Execute(5);
						this.RunRequest(4);
						this.SetEncodingMode(0);
						return;
					} //if

					switch (encodingMode) {
						case 0:
							SetRequestBody(BufferUtil.ToBytes(BuildQueryString()));
							this.RunRequest(2);
							break;
						case 1:
							// Execute(5) resets the MIME message, dropping the parts added by any
							// earlier send.
							mimeMessage.Execute(5);
							parts = mimeMessage.Parts();
							// Each form variable object itself becomes a part. Its value is copied
							// into its content with encoding index 0, and it is given a
							// Content-Disposition header carrying its name.
							for (index = 0; index < FormVariableCount(); index++) {
								variable = GetFormVariable(index);
								variable.SetContent(BufferUtil.ToBytes(variable.GetContentId()));
								variable.SetEncodingIndex(0);
								variable.SetHeadersFromText("Content-Disposition: form-data; name=\"" + variable.GetDispositionName() + "\"\r\n");
								parts.Add(variable);
							} //for

							// Execute(4) writes the message into memory. Root headers are left out
							// unless IncludeHeaders is set, so the boundary is carried in the
							// request content type instead.
							mimeMessage.Execute(4);
							this.SetRequestContentType("multipart/form-data; boundary=\"" + mimeMessage.Boundary() + "\"");
							// After Execute(4) the data mode is 4, so OutputBytes returns the
							// written bytes as they stand.
							SetRequestBody(mimeMessage.OutputBytes());
							this.RunRequest(2);
							break;
						case 2:
							// Mode 2 puts the encoded variables after "?" on the current URL and
							// runs request type 1.
							this.SetUrl(GetUrl() + "?" + BuildQueryString());
							this.RunRequest(1);
							break;
					} //switch
				} finally {
					// busyAction is cleared under the same lock in finally, so a failed request
					// still frees the object for the next action.
					System.Threading.Monitor.Enter(((ChannelState)this).SyncObject);
					try {
						busyAction = 0;
					} finally {
						System.Threading.Monitor.Exit(((ChannelState)this).SyncObject);
					} //try
				} //try
			} //if
		} //PerformAction
///////////////////////////////////////////////////////////////////////////////
		public void SetEncodingMode(int mode) {
			encodingMode = mode;
			// Any other mode is stored but leaves the content type as it was, and PerformAction
			// then runs no request for it.
			switch (encodingMode) {
				case 0:
					this.SetRequestContentType("application/x-www-form-urlencoded");
					break;
				case 1:
					// The boundary parameter is added only when a multipart request is sent.
					this.SetRequestContentType("multipart/form-data");
					break;
				case 2:
					this.SetRequestContentType("");
					break;
			} //switch
		} //SetEncodingMode
///////////////////////////////////////////////////////////////////////////////
		public FormDataPart GetFormVariable(int index) {
			EnsureFormVariable(index);
			return (FormDataPart)formVariables.ItemAt(index);
		} //GetFormVariable
///////////////////////////////////////////////////////////////////////////////
		internal void EnsureFormVariable(int index) {
			// Valid indexes run from 0 to FormVariableCount() - 1; others fail with code 202.
			if (index < 0 || index >= formVariables.Size()) {
				throw new CodedException(202, "Invalid FormVarIndex.");
			}

			// A null slot gets a blank part on first access, so callers always receive an object.
			if (formVariables.ItemAt(index) == null) {
				formVariables.SetAt(new FormDataPart(), index);
			} //if
		} //EnsureFormVariable
///////////////////////////////////////////////////////////////////////////////
		public int FormVariableCount() {
			return formVariables.Size();
		} //FormVariableCount
///////////////////////////////////////////////////////////////////////////////
		public void SetFormVariableCount(int count) {
			if (count < 0) {
				throw new CodedException(202, "Invalid FormVarCount.");
			}
			formVariables.SetCount(count);
		} //SetFormVariableCount
///////////////////////////////////////////////////////////////////////////////
		//Unified event raiser.
		public override void FireConnected(int code, string text) {
			if (statusEvents != null) {
				statusEvents.OnStatusCode(code, text);
			} //if
		} //FireConnected
///////////////////////////////////////////////////////////////////////////////
		public override void FireStatusPart(string name, int index, string value, string extra) {
			if (statusEvents != null) {
				// The extra argument is not passed on.
				statusEvents.OnStatusPart(name, index, value);
			} //if
		} //FireStatusPart
///////////////////////////////////////////////////////////////////////////////
		public override void FireStatusFlags(string name, bool[] flags) {
			if (statusEvents != null) statusEvents.OnStatusFlags(name, flags);
		} //FireStatusFlags
///////////////////////////////////////////////////////////////////////////////
		public override void FireDisconnected(int code, string text) {
			// The base handler runs before the sink hears the reason.
			base.FireDisconnected(code, text);

			if (statusEvents != null) {
				statusEvents.OnStatusReason(code, text);
			} //if
		} //FireDisconnected
///////////////////////////////////////////////////////////////////////////////
		public override void FireHeader(string name, string value) {
			// Headers are not forwarded while an error is recorded in currentError.
			if ((statusEvents != null)&&(((ChannelState)this).currentError == null))statusEvents.OnStatusPair(name, value);
		} //FireHeader
///////////////////////////////////////////////////////////////////////////////
		public override void FireSetCookie(string first, string second, string third, string fourth, string fifth, bool flag) {
			// Cookie details are likewise held back while currentError is set.
			if ((statusEvents != null) && (((ChannelState)this).currentError == null)) statusEvents.OnStatusEntry(first, second, third, fourth, fifth, flag);
		} //FireSetCookie
///////////////////////////////////////////////////////////////////////////////
		public override void FireStatusCount(int count) {
			if (statusEvents != null) statusEvents.OnStatusCount(count);
		} //FireStatusCount
///////////////////////////////////////////////////////////////////////////////
		public override void FireTransfer(int index, long offset, byte[] data) {
			// The percentage is computed from the byte offset by the buffer at the given index.
			if (statusEvents != null)statusEvents.OnStatusBlock(index, offset, Buffers[index].ComputePercent(offset), data);
		} //FireTransfer
///////////////////////////////////////////////////////////////////////////////
		public override void FireStartTransfer(int limit) {
			if (statusEvents != null) statusEvents.OnStatusLimit(limit);
		} //FireStartTransfer
///////////////////////////////////////////////////////////////////////////////
		public override void FireError(int code, string description) {
			if (statusEvents != null) statusEvents.OnStatusField(code, description);
		} //FireError
	} //FormRequest
} //PaymentGateway
