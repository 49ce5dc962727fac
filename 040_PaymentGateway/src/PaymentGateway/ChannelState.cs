using System;

namespace PaymentGateway {
  /// <summary>
  /// Base of the engine objects the components wrap: holds the owner's sync object, reports
  /// errors through FireError and dispatches Config("name" / "name=value") strings to the
  /// ResolveField overrides. Subclasses name their override in several ways (BuildValue,
  /// GetSetting, GetOption, ...); ResolveField, the name most of them use, is the one declared.
  /// </summary>
  internal partial class ChannelState : IDisposable {
    /// <summary>The empty byte array engine fields start from.</summary>
    public static readonly byte[] EmptyBytes = new byte[0];

    private object syncRoot;

    public ChannelState(object owner) {
      syncRoot = owner;
    }

    /// <summary>
    /// Whether this host is exempt from the component licence checks. No host is (see
    /// LicenseHelper), so the checks always run.
    /// </summary>
    public static bool E() {
      return false;
    }

    /// <summary>The object callers lock on (the component's SyncRoot).</summary>
    public object GetSyncRoot() {
      return syncRoot;
    }

    public void SetSyncRoot(object value) {
      syncRoot = value;
    }

    /// <summary>The charset the engine decodes text with; event args copy it.</summary>
    public string GetCharset() {
      return charsetName ?? BufferUtil.GetDefaultEncoding().WebName;
    }

    /// <summary>
    /// An error raised by a host event handler: it ends the current action. The parsers' resets
    /// pass null (no pending error), which does nothing.
    /// </summary>
    public void ReportError(CodedException error) {
      if (error != null) throw error;
    }

    /// <summary>Reports an error through the error event instead of throwing it.</summary>
    protected void RaiseError(CodedException error) {
      FireError(error.ErrorCode(), error.GetDescription());
    }

    public virtual void FireError(int code, string description) {
    }

    /// <summary>
    /// Runs one configuration string: "name" reads the setting, "name=value" writes it (and
    /// returns ""). Names are matched without regard to case.
    /// </summary>
    public string Config(string configurationString) {
      if (configurationString == null) configurationString = "";
      int eq = configurationString.IndexOf('=');
      ConfigParameter parameter = eq < 0
        ? new ConfigParameter(configurationString.Trim(), null)
        : new ConfigParameter(configurationString.Substring(0, eq).Trim(), configurationString.Substring(eq + 1));
      string result = ResolveField(parameter);
      return result ?? "";
    }

    /// <summary>Settings no subclass knows end here.</summary>
    protected internal virtual string ResolveField(IParameterSource parameter) {
      throw new CodedException(593, "Unknown config setting.");
    }

    public virtual void Dispose() {
    }

    internal sealed class ConfigParameter : IParameterSource {
      private readonly string name;
      private readonly string value;

      public ConfigParameter(string name, string value) {
        this.name = name;
        this.value = value;
      }

      public bool HasName(string settingName) {
        return string.Equals(name, settingName, StringComparison.OrdinalIgnoreCase);
      }

      public bool IsQuery() {
        return value == null;
      }

      public bool GetBool() {
        string text = (value ?? "").Trim();
        return text.Equals("True", StringComparison.OrdinalIgnoreCase) || text == "1";
      }

      public string GetValue() {
        return value ?? "";
      }

      public int GetInt() {
        return int.Parse((value ?? "").Trim(), System.Globalization.CultureInfo.InvariantCulture);
      }
    }
  }
}
