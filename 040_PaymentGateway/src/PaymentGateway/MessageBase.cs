namespace PaymentGateway {
  /// <summary>
  /// Base of the gateway request builders (PaymentMessage): the HTTP form request they post
  /// through, with the two transfer callbacks the gateways override and the names the gateway
  /// files give the form and request setters.
  /// </summary>
  internal class MessageBase : FormRequest {
    public MessageBase(object owner, object context) : base(owner, context) {
    }

    /// <summary>A status line of the transfer (the gateways keep the last one).</summary>
    public virtual void OnStatusLine(string text, bool[] flags) {
      base.FireStatusFlags(text, flags);
    }

    /// <summary>A header of the response (name, value).</summary>
    public virtual void OnSetCookie(string name, string value, string arg3, string arg4, string arg5, bool flag) {
      base.FireSetCookie(name, value, arg3, arg4, arg5, flag);
    }

    // The transfer callbacks of the request reach the gateways' overrides.
    public override void FireStatusFlags(string name, bool[] flags) {
      OnStatusLine(name, flags);
    }

    public override void FireSetCookie(string first, string second, string third, string fourth, string fifth, bool flag) {
      OnSetCookie(first, second, third, fourth, fifth, flag);
    }

    /// <summary>Adds a name/value pair to the form posted to the gateway.</summary>
    public void AddFormField(string name, string value) {
      AddFormVariable(name, value);
    }

    /// <summary>The form variables (parts) of the request.</summary>
    public int GetFormPartCount() { return FormVariableCount(); }
    public FormDataPart GetFormPart(int index) { return GetFormVariable(index); }
    public void SetPartCount(int count) { SetFormVariableCount(count); }

    /// <summary>How the form variables are sent: 0 URL-encoded, 1 multipart, 2 query string. The
    /// HTML-page gateways (CreditCardGateway.NetbanxOrbital ParseHtmlResponse, Ibiz's ProcessMicrHtmlGateway) choose mode 1 before
    /// adding the fields they post; the HTML scan itself takes no mode.</summary>
    public void SetPostMode(int mode) { SetEncodingMode(mode); }

    /// <summary>Sends the form variables to the URL (FormRequest action 1).</summary>
    public void SubmitForm() { StartAction(1); }

    /// <summary>Sends the request body with the HTTP method (2 POST).</summary>
    public void Send(int method) { RunRequest(method); }
  }
}
