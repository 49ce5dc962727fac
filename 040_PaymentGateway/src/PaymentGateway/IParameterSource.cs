namespace PaymentGateway {
  /// <summary>One parsed configuration string handed to ResolveField.</summary>
  internal interface IParameterSource {
    /// <summary>Whether the setting has this name (case-insensitive).</summary>
    bool V(string name);

    /// <summary>Whether the setting is read (no "=value" was given).</summary>
    bool i();

    /// <summary>The value as a boolean ("True" or "1").</summary>
    bool t();

    /// <summary>The value as text ("" when the setting is read).</summary>
    string E();

    /// <summary>The value as text (as E).</summary>
    string D();

    /// <summary>The value as an integer.</summary>
    int W();
  }
}
