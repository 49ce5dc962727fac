/*
 * Turns a header line into column names, then reads file-list entries against those columns,
 * keeping the name, time and size of the last entry parsed. Parse, which the constructor runs,
 * must come before ParseEntry.
 */
using System;
using tSYS=System;
using PaymentGateway;

namespace PaymentGateway {
	internal sealed class FileListParser {
		private string[] columns = null;
		private string sourceText = null;
		private bool complete = false;
		private long fileSize = 0;
		private string fileTime = "";
		private string fileName = "";

		// 
		// Constructors
		//
		internal FileListParser(string d) {
			Parse(d);
		}

		// 
		// Properties
		//
		public string GetSourceText() {
			return sourceText;
		}
		
		public void Parse(string s) {
			ObjectList a = new ObjectList();
			StringTokenizer2 st = new StringTokenizer2(s, " ;");
			while (st.PrepareNext()) {
				string item = st.NextToken();
				item = item.Trim();
				a.Add(item);
			}
			columns = (string[]) a.ToArray(typeof(string));
			sourceText = s;
		}

		public bool IsComplete() {
			return complete;
		}

		public long GetFileSize() {
			return fileSize;
		}

		public string GetFileTime() {
			return fileTime;
		}

		public string GetFileName() {
			return fileName;
		}

		// 
		// Instance Methods
		//
		public void ParseEntry(string entry) {
			StringTokenizer2 st = new StringTokenizer2(entry, " ;");
			fileTime = "";
			// Tokens are matched to columns by position, and the loop ends when either the tokens
			// or the columns run out. For columns filetime;filetime;filesize;filename, the entry
			// "Mon 12:00 100 a.txt" gives time "Mon 12:00", size 100 and name "a.txt".
			for (int k = 0; k < columns.Length && st.PrepareNext(); k++) {
				string item = st.NextToken();
				string p = columns[k];
				if (BufferUtil.EqualsIgnoreCase(p, "filename")) {
					fileName = item;
				}
				else if (BufferUtil.EqualsIgnoreCase(p, "filetime")) {
					if (fileTime.Length > 0) {
						fileTime += " ";
					}
					fileTime += item;
				}
				else if (BufferUtil.EqualsIgnoreCase(p, "filesize")) {
					// A size token that is not a number makes long.Parse throw.
					fileSize = long.Parse(item);
				}
			}
		}
	}
}
