namespace PaymentGateway {
  /// <summary>
  /// Base of the gateway request builders (PaymentMessage): the HTTP form request they post
  /// through, with the two transfer callbacks the gateways override and the names the gateway
  /// files give the form and body setters.
  /// </summary>
  internal class MessageBase : FormRequest {
    public MessageBase(object owner, object context) : base(owner, context) {
    }

    /// <summary>A status line of the transfer (the gateways keep the last one).</summary>
    public virtual void ProcessOptions(string text, bool[] flags) {
      base.q(text, flags);
    }

    /// <summary>A header of the response (name, value).</summary>
    public virtual void ProcessForm(string name, string value, string arg3, string arg4, string arg5, bool flag) {
      base.j(name, value, arg3, arg4, arg5, flag);
    }

    // The transfer callbacks of the request reach the gateways' overrides.
    public override void q(string name, bool[] flags) {
      ProcessOptions(name, flags);
    }

    public override void j(string first, string second, string third, string fourth, string fifth, bool flag) {
      ProcessForm(first, second, third, fourth, fifth, flag);
    }

    /// <summary>Adds a name/value pair to the form posted to the gateway.</summary>
    public void u(string name, string value) {
      AddFormVariable(name, value);
    }

    public void SetFormField(string name, string value) { u(name, value); }
    public void AddField(string name, string value) { u(name, value); }
    public void AddParameter(string name, string value) { u(name, value); }
    public void AddFormField(string name, string value) { u(name, value); }

    /// <summary>The request body and its content type.</summary>
    public void SetPostData(string body) { xU(body); }
    public void SetPostData(byte[] body) { xU(body); }
    public void SetContentType(string contentType) { xA(contentType); }

    public void Rn(string contentType) { xA(contentType); }
    public string nz() { return GetContentType(); }

    /// <summary>The timeout in seconds.</summary>
    public void A(int seconds) { jS(seconds); }

    /// <summary>The URL the request goes to.</summary>
    public void SetTarget(string url) { xS(url); }

    /// <summary>Request state, format and timeout before a transaction.</summary>
    public void SetState(int state) { s(state); }
    public void SetRequestFormat(int format) { d(format); }

    /// <summary>The form variables (parts) of the request.</summary>
    public new int M() { return FormVariableCount(); }
    public FormDataPart b(int index) { return GetFormVariable(index); }
    public int GetPartCount() { return FormVariableCount(); }
    public int GetFormPartCount() { return FormVariableCount(); }
    public FormDataPart GetPart(int index) { return GetFormVariable(index); }
    public FormDataPart GetFormPart(int index) { return GetFormVariable(index); }
    public void SetPartCount(int count) { SetFormVariableCount(count); }

    /// <summary>How the form variables are sent: 0 URL-encoded, 1 multipart, 2 query string. The
    /// HTML-page gateways (CreditCardGateway.NetbanxOrbital ParseHtmlResponse, Ibiz's RO) choose mode 1 before
    /// adding the fields they post; the HTML scan itself takes no mode.</summary>
    public void SetPostMode(int mode) { SetEncodingMode(mode); }
    public void SetParseMode(int mode) { SetEncodingMode(mode); }
    public void RO(int mode) { SetEncodingMode(mode); }

    /// <summary>Sends the form variables to the URL (FormRequest action 1).</summary>
    public void b() { StartAction(1); }
    public void Fetch() { b(); }

    /// <summary>Sends the request body with the HTTP method (2 POST).</summary>
    public void xP(int method) { xc(method); }
    public void Send(int method) { xc(method); }

    /// <summary>Interrupts the running request (the components' Interrupt).</summary>
    public new void i() { Interrupt(); }

    /// <summary>Extra request headers. GatewayClient.Transactions hands SetUser its firstName(), which holds the
    /// OtherHeaders setting (GatewayClient.Settings), where CreditCardGateway.Transactions calls RI(Nl()).</summary>
    public void SetOtherHeaders(string headers) { RI(headers); }
    public void SetRequestHeaders(string headers) { RI(headers); }
    public void SetHeaders(string headers) { RI(headers); }
    public void SetUser(string headers) { RI(headers); }
  }
}
