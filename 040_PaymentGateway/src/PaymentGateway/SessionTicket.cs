/*
 * Holds a ticket id, its data, an optional owner and its creation time in Unix milliseconds. A
 * ticket is valid only while its id is non-empty and less than LifetimeMillis has passed.
 */
using System;

namespace PaymentGateway {
	internal sealed class SessionTicket {
		private byte[] ticketId;
		private byte[] ticketData;
		private long created;
		private String owner;
		public SessionTicket(byte[] key, byte[] pub) {
			ticketId = key;
			this.ticketData = pub;
			created = TimeHelper.UnixTimeMillis();
		}
		
		public byte[] GetTicketId() {
			return ticketId;
		}
		
		public byte[] GetTicketData() {
			return this.ticketData;
		}

		public void SetOwner(String aliasStr) {
			owner = aliasStr;
		}

		public bool IsOwnedBy(String aliasStr) {
			// A null alias never matches, even when no owner was set.
			if (aliasStr != null)
				return aliasStr.Equals(owner);
			
			return false;
		}

		public static long LifetimeMillis = 36000000; // 10 hours

		public String GetIdText() {
			return EncodeId(ticketId);
		}
		
		public bool IsValid() {
			if (ticketId == null || ticketId.Length == 0)
				return false;
			
			// A ticket created at 1,000 ms stays valid until the clock reads 36,001,000.
			return TimeHelper.UnixTimeMillis() < created + LifetimeMillis;
		}
		
		public bool IsOlderThan(SessionTicket cand) {
			if (cand == null)
				return true;

			return created < cand.created;
		}
		
		/// <summary>
		/// Static, so callers holding only raw id bytes get the same key text as GetIdText.
		/// </summary>
		public static String EncodeId(byte[] test) {
			return BufferUtil.GetString(LockedState.ToBase64Bytes(test, true));
		}

		public bool MatchesId(byte[] sig) {
			if (sig.Length != ticketId.Length)
				return false;
			for (int i = 0; i < sig.Length; i++) {
				if (sig[i] != ticketId[i])
					return false;
			}
			return true;
		}
	}
}
