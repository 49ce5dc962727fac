/*
 * Holds one namespace binding, a prefix and its value, and renders it as attribute text of the
 * form :prefix="value", leaving out the :prefix part when the prefix is xmlns.
 */
using System;

namespace PaymentGateway {
	internal sealed class NamespaceDeclaration : CertificateBase{
		private String value;
		private String prefix;
		public NamespaceDeclaration() : this("", "") {
		}
		public NamespaceDeclaration(String value, String prefix) {
			this.value = value;
			this.prefix = prefix;
		}
		public String GetValue() {
			return value;
		}
		public String GetPrefix() {
			return prefix;
		}
		public override bool Equals(Object obj) {
			// A string argument is compared with the bound value alone, in both branches, so a
			// declaration can be looked up by its value.
			if (obj is String) {
				String text = (String) obj;
				if (text.IndexOf(":") > 0) {
					return (prefix + ":" + text).Equals(prefix + ":" + value);
				}
				else return text.Equals(value);
			}
			else {
				return base.Equals(obj);
			}
		}
		public override int GetHashCode() {
			return base.GetHashCode();
		}
		public override String ToString() {
			TextBuffer2 buffer = new TextBuffer2();
			buffer.AppendString("");
			if (!prefix.Equals("xmlns")) {
				buffer.AppendString(":" + prefix);
			}

			buffer.AppendString("=\"" + value + "\"");
			return buffer.ToText();
		}

		public override Object Clone() {
			return this.MemberwiseClone();
		}
	}
}
