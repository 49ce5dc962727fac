namespace PaymentGateway {
  /// <summary>One parsed configuration string handed to ResolveField.</summary>
  internal interface IParameterSource {
    /// <summary>Whether the setting has this name (case-insensitive).</summary>
    bool HasName(string name);

    /// <summary>Whether the setting is read (no "=value" was given).</summary>
    bool IsQuery();

    /// <summary>The value as a boolean ("True" or "1").</summary>
    bool GetBool();

    /// <summary>The value as text ("" when the setting is read).</summary>
    string GetValue();

    /// <summary>The value as an integer.</summary>
    int GetInt();
  }
}
