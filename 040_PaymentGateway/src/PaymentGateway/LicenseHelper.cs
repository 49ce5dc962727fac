using System;

namespace PaymentGateway {
  /// <summary>
  /// The components' licence check. A runtime key is accepted only when it was issued for the
  /// component id; no key is issued or held here, so every check refuses and no key is derived.
  /// The components name the same two operations in several ways: O/ValidateKey/
  /// ValidateRuntimeKey/ValidateRuntimeLicense check a key, x/GetKey/GetLicenseKey/
  /// GetRuntimeKey/GetRuntimeLicense derive one from an installed development licence.
  /// </summary>
  internal static class LicenseHelper {
    /// <summary>Throws unless rtk is a runtime key issued for the component; none is.</summary>
    public static void O(int componentId, Type type, string rtk) {
      if (rtk == null || rtk.Length == 0) {
        throw new nsoftware.InPay.InPayException("No runtime license: " + type.Name + " (component " + componentId + ") needs a runtime license key.");
      }
      throw new nsoftware.InPay.InPayException("Invalid runtime license: the key given to " + type.Name + " (component " + componentId + ") is not a valid license.");
    }

    public static void ValidateKey(int componentId, Type type, string rtk) {
      O(componentId, type, rtk);
    }

    public static void ValidateRuntimeKey(int componentId, Type type, string rtk) {
      O(componentId, type, rtk);
    }

    public static void ValidateRuntimeLicense(int componentId, Type type, string rtk) {
      O(componentId, type, rtk);
    }

    /// <summary>
    /// Derives the runtime key from the development licence installed on the machine. None is
    /// installed, so there is no key: returns null and sets error to 1.
    /// </summary>
    public static string x(int componentId, Type type, ref int error) {
      error = 1;
      return null;
    }

    public static string GetKey(int componentId, Type type, ref int error) {
      return x(componentId, type, ref error);
    }

    public static string GetLicenseKey(int componentId, Type type, ref int error) {
      return x(componentId, type, ref error);
    }

    public static string GetRuntimeKey(int componentId, Type type, ref int error) {
      return x(componentId, type, ref error);
    }

    public static string GetRuntimeLicense(int componentId, Type type, ref int error) {
      return x(componentId, type, ref error);
    }
  }
}
