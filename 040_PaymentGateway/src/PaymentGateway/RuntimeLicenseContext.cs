using System;
using System.Collections;
using System.ComponentModel;

namespace PaymentGateway {
  /// <summary>
  /// The licence context the components validate under inside a web request: runtime usage, with
  /// only the keys saved into it during that validation.
  /// </summary>
  internal sealed class RuntimeLicenseContext : LicenseContext {
    private readonly Hashtable savedKeys = new Hashtable();

    public override LicenseUsageMode UsageMode {
      get { return LicenseUsageMode.Runtime; }
    }

    public override string GetSavedLicenseKey(Type type, System.Reflection.Assembly resourceAssembly) {
      return (string)savedKeys[type.AssemblyQualifiedName];
    }

    public override void SetSavedLicenseKey(Type type, string key) {
      savedKeys[type.AssemblyQualifiedName] = key;
    }
  }
}
