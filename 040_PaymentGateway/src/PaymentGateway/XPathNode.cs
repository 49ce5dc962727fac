/*
 * Builds and queries an element tree for a small path language. Each node links to its parent and
 * siblings and owns a list of its children, so paths can be walked both up and down. SelectNode
 * reads one path step per call and recurses into the chosen node until the tokenizer runs out of
 * steps. Names are tested through the node's NameFilter. A namespace prefix is resolved through
 * the declaration lists of the node and then its ancestors.
 */
using System;

namespace PaymentGateway {
	internal sealed class XPathNode : CertificateBase{
		/// <summary>
		/// Children form a doubly linked list from firstChild to lastChild, and childCount is kept
		/// in step by InsertAfter.
		/// </summary>
		private XPathNode parent;
		private XPathNode previousSibling;
		private XPathNode nextSibling;
		private XPathNode firstChild;
		private XPathNode lastChild;
		internal ObjectList NamespaceDeclarations;
		internal ObjectList Attributes;
		internal int Depth;
		internal int Index;
		internal int Size;
		internal int Offset;
		internal int ContentEnd;
		private int childCount;
		private bool isRoot;
		private NameFilter nameFilter;
		/// <summary>
		/// Collects the node's text, which GetValue returns.
		/// </summary>
		internal TextBuffer2 ValueBuilder = new TextBuffer2(16);


		public XPathNode() {
			NamespaceDeclarations = new ObjectList();
			Attributes = new ObjectList();
			nameFilter = new NameFilter();
			isRoot = true;
		}
		/// <summary>
		/// Stores the given lists themselves rather than copies, so the caller's later changes to
		/// them show through this node.
		/// </summary>
		internal XPathNode(XPathNode parentNode, NameFilter filter, ObjectList attributes, ObjectList namespaces, int depth, int size) {
			parent = parentNode;
			nameFilter = filter;
			isRoot = false;
			Attributes = attributes;
			NamespaceDeclarations = namespaces;
			Depth = depth;
			Size = size;
		}
		public String GetLocalName() {
			return nameFilter.RawName;
		}
		/// <summary>
		/// Builds the path by recursing to the root first, so a node b under a under the root
		/// yields the root's path followed by "/a/b".
		/// </summary>
		public String GetPath() {
			String path = "";
			if (parent != null) {
				path = parent.GetPath();
			}

			return path + "/" + this.GetLocalName();
		}
		public XPathNode GetParent() {
			return parent;
		}
		public int GetChildCount() {
			return childCount;
		}
		public ObjectList GetChildren() {
			ObjectList children = new ObjectList(childCount);
			for (XPathNode child = firstChild; child != null; child = child.nextSibling) {
				children.Add(child);
			}

			return children;
		}
		/// <summary>
		/// Matches on either prefix or value, checks this node's declarations before its ancestors'
		/// declarations, and returns "" if nothing matches up to the root.
		/// </summary>
		public String ResolveNamespace(String prefix) {
			int i = 0;
			for (; i < NamespaceDeclarations.Size(); i++) {
				NamespaceDeclaration declaration = (NamespaceDeclaration) NamespaceDeclarations.ItemAt(i);
				if (declaration.GetPrefix().Equals(prefix) || declaration.GetValue().Equals(prefix)) return declaration.GetValue();
			}
			return parent != null ? parent.ResolveNamespace(prefix) : "";
		}
		/// <summary>
		/// With matchSelf set, the step only tests this node. Without it, the step chooses among
		/// the children. Every later step is taken with matchSelf false.
		/// </summary>
		public XPathNode SelectNode(StringTokenizer2 path, bool matchSelf) {
			XPathNode result = null;
			string token = path.NextToken();
			if (token.Equals(".")) {
				result = this;
			}
			else if (token.Equals("..")) {
				result = parent;
			}
			else {
				int pos = 0;
				int end = 0;
				String predicate = "";
				// Splits a step such as "item[2]" into the token "item" and the predicate "2".
				if ((pos = token.IndexOf("[")) > -1) {
					end = token.IndexOf("]", pos);
					predicate = BufferUtil.Substring(token, pos + 1, end).Trim();
					token = BufferUtil.Substring(token, 0, pos).Trim();
				}
				// A prefixed name such as "ns:item", where ns resolves to "urn:x", becomes
				// "urn:x/item". An unresolved prefix ends the search with null.
				if ((pos = token.IndexOf(":")) != -1) {
					String namespaceUri = ResolveNamespace(BufferUtil.Substring(token, 0, pos).Trim());
					if (namespaceUri.Length == 0) {
						return null;
					}

					if (!namespaceUri.EndsWith("/")) {
						namespaceUri += "/";
					}

					token = namespaceUri + BufferUtil.SubstringFrom(token, pos + 1).Trim();
				}
				if (token.Length > 0 && matchSelf != false && !MatchesName(token)) {
					return null;
				}
				else if (predicate.Length > 0 && firstChild != null) {
					// A numeric predicate is a 1-based position among the children whose names
					// match. For [2], pos counts down at each match and stops on the second one.
					// With fewer matches the loop ends with null, and "" or "0" fails the pos < 1
					// check.
					if (IsNumeric(predicate)) {
						pos = ParseNumber(predicate);
						if (pos < 1 || pos > childCount) {
							return null;
						}

						if (!matchSelf) {
							result = firstChild;
							while (result != null) {
								if (result.MatchesName(token)) {
									pos--;
								}

								if (pos == 0) {
									break;
								}

								result = result.nextSibling;
							}
						}
						else if (pos != 1) {
							return null;
						}
					}
					else if (predicate.StartsWith("@")) {
						String attributeName = "";
						String attributeValue = "";
						if ((pos = predicate.IndexOf("=", 1)) > 1) {
							attributeName = BufferUtil.Substring(predicate, 1, pos).Trim();
							pos++;
							end = predicate.Length - 1;
							char quote = predicate[end];
							if (quote == '"' || quote == '\'') {
								while (predicate[pos] == quote) pos++;
							}

							quote = predicate[end];
							if (quote == '"' || quote == '\'') {
								while (predicate[end] == quote) end--;
							}

							attributeValue = BufferUtil.Substring(predicate, pos, end + 1).Trim();
						}
						else {
							attributeName = BufferUtil.SubstringFrom(predicate, 1).Trim();
						}
						if (!matchSelf) {
							result = firstChild;
							while (result != null) {
								if (result.MatchesName(token) && result.HasAttributeValue(attributeName, attributeValue)) {
									break;
								}

								result = result.nextSibling;
							}
						}
						else if (!this.HasAttributeValue(attributeName, attributeValue)) {
							return null;
						}
					}
					else if (predicate.StartsWith("last()")) {
						end = 0;
						if ((pos = predicate.IndexOf("-")) > -1) {
							String offsetText = BufferUtil.SubstringFrom(predicate, pos + 1).Trim();
							if (IsNumeric(offsetText)) {
								end = ParseNumber(offsetText);
							}
							else {
								return null;
							}
						}
						result = lastChild;
						while (result != null) {
							if (result.MatchesName(token)) {
								if (end == 0) {
									break;
								}

								end--;
							}
							result = result.previousSibling;
						}
					}
					else {
						return null;
					}
				}
				else if (!matchSelf) {
					result = firstChild;
					while (result != null) {
						if ((result.MatchesName(token))) {
							break;
						}
						result = result.nextSibling;
					}
				}
			}
			// Once the earlier checks pass for the self step, the node itself becomes the result,
			// and the walk continues from it.
			if (matchSelf) {
				result = this;
			}

			if (path.PrepareNext() && result != null) {
				return result.SelectNode(path, false);
			}
			else return result;
		}
		/// <summary>
		/// An empty name or "*" matches any node.
		/// </summary>
		public bool MatchesName(String name) {
			if (name.Length == 0 || name.Equals("*")) {
				return true;
			}
			else return nameFilter.Matches(name);
		}
		/// <summary>
		/// Accepts only digits, with no sign, and the empty string passes.
		/// </summary>
		private static bool IsNumeric(String text) {
			int i = 0;
			for (; i < text.Length; i++) {
				if (!char.IsDigit(text[i])) {
					return false;
				}
			}

			return true;
		}
		private static int ParseNumber(String text) {
			int number = 0;
			for (int i = 0; i < text.Length; i++) {
				number = number * 10 + (text[i] - '0');
			}

			return number;
		}
		/// <summary>
		/// A prefix is compared only when the name has one, for example "p:id". The value must
		/// match exactly.
		/// </summary>
		public bool HasAttributeValue(String name, String value) {
			String prefix = "";
			int colon = name.IndexOf(":");
			if (colon >= 0) {
				prefix = BufferUtil.Substring(name, 0, colon);
				name = BufferUtil.SubstringFrom(name, colon + 1);
			}

			int i = 0;
			for (; i < Attributes.Size(); i++) {
				XmlAttribute attribute = (XmlAttribute) Attributes.ItemAt(i);
				if ((prefix.Length <= 0 || attribute.Prefix().Equals(prefix)) && attribute.Name().Equals(name) && attribute.Value().Equals(value)) {
					return true;
				}
			}

			return false;
		}
		public void AppendChild(XPathNode child) {
			child.parent = this;
			this.InsertAfter(lastChild, child);
		}
		/// <summary>
		/// Counts the child first. Then it places the child at the front when the list is empty or
		/// no anchor is given, and otherwise links it after the anchor, moving lastChild when the
		/// anchor was last.
		/// </summary>
		private void InsertAfter(XPathNode after, XPathNode node) {
			childCount++;
			if (firstChild == null || lastChild == null || after == null) {
				this.InsertFirst(node);
			}
			else {
				XPathNode next = after.nextSibling;
				after.nextSibling = node;
				node.previousSibling = after;
				node.nextSibling = next;
				if (next == null) {
					lastChild = node;
				}
			}
		}
		private void InsertFirst(XPathNode node) {
			XPathNode first = firstChild;
			if (first == null) {
				firstChild = lastChild = node;
				node.previousSibling = node.nextSibling = null;
			}
			else {
				node.nextSibling = firstChild;
				firstChild.previousSibling = node;
				firstChild = node;
			}
		}
		public XPathNode FindChild(String name) {
			XPathNode child = firstChild;
			while (child != null) {
				if (child.MatchesName(name)) return child;
				child = child.nextSibling;
			}

			return null;
		}
		/// <summary>
		/// Zero-based. It returns null once the index runs past the last child.
		/// </summary>
		public XPathNode GetChildAt(int index) {
			XPathNode child = firstChild;
			for (; index-- > 0 && child != null; child = child.nextSibling) {
			}

			return child;
		}
		public String GetValue() {
			return this.ValueBuilder.ToText();
		}
		/// <summary>
		/// The copy is shallow: it shares links, lists, the filter and ValueBuilder with the
		/// original.
		/// </summary>
		public override Object Clone() {
			return this.MemberwiseClone();
		}
	}
}
