/*
 * Keeps session tickets in a hashtable keyed by the encoded ticket id, and every public method
 * holds the same lock. Add stores or replaces a ticket under its id text and, once the count
 * passes the limit, prunes it. TakeTicket encodes raw id bytes the same way, so it finds what Add
 * stored, and clears an expired ticket instead of returning it.
 */
using System;
using System.Collections;

namespace PaymentGateway {

	/// <summary>
	/// Stores a number of session tickets, removing unusable ones and the oldest one
	/// when more than the limit are stored.
	/// </summary>
	
	internal sealed class ConnectionOptions {

		private Hashtable tickets = new Hashtable();
		private object syncRoot = new object();
		/// <summary>
		/// Count above which Add prunes: storing the 201st ticket triggers one prune pass.
		/// </summary>
		private int maxTickets = 200;

		public void Add(SessionTicket key) {
			System.Threading.Monitor.Enter(this.syncRoot);
			try {
				RuntimeHelper.SetValue(tickets, key.GetIdText(), key);

				if (RuntimeHelper.GetCount(tickets) > maxTickets)
					Prune();
			}

			finally { System.Threading.Monitor.Exit(this.syncRoot); }
		}

		public SessionTicket TakeTicket(byte[] id) {
			System.Threading.Monitor.Enter(this.syncRoot);
			try {
				String shaKey = SessionTicket.EncodeId(id);
				SessionTicket key = (SessionTicket)RuntimeHelper.GetValue(tickets, shaKey);
				if (key != null) {
					if (!key.IsValid()) {
						RuntimeHelper.SetValue(tickets, shaKey, null);
						key = null;
					}
				}
				return key;
			}

			finally { System.Threading.Monitor.Exit(this.syncRoot); }
		}

		/// <summary>
		/// Runs only under the lock taken by Add; it clears expired tickets plus the single oldest
		/// one, even if that one is still valid. Expired ids are collected and cleared after the
		/// loop, which keeps the table unchanged while its keys are enumerated.
		/// </summary>
		private void Prune() {
			SessionTicket canKey = null;

			IEnumerator e = RuntimeHelper.GetKeyEnumerator(tickets);
			ObjectList arr = new ObjectList();
			
			while (e.MoveNext()) {
				String sha = (String)e.Current;
				SessionTicket test = (SessionTicket)RuntimeHelper.GetValue(tickets, sha);
				if (!test.IsValid())
					arr.Add(sha);
				
				// IsOlderThan(null) is true, so the first ticket seeds the candidate.
				if (test.IsOlderThan(canKey))
					canKey = test;
			}
			
			if (canKey != null) {
				RuntimeHelper.SetValue(tickets, canKey.GetIdText(), null);
			}
			
			for (int i = 0; i < arr.Size(); i++) {
				RuntimeHelper.SetValue(tickets, (String)arr.ItemAt(i), null);
			}
		}
	}
}
