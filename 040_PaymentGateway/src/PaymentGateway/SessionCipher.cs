/*
 * Wraps a CipherSuiteNames instance with a key size and a counter; SetCipher stores a copy of what
 * it is given. Reset marks it initialized and sets the counter to 0. NextCounter returns the value
 * and then increments it, so successive calls give 0, 1, 2.
 */
namespace PaymentGateway {
	internal sealed class SessionCipher {
		public CipherSuiteNames cipher;
		private bool initialized = false;
		private long counter = 0;
		private int keyBits;

		public void CreateCipher(int nKeyAlg) {
			cipher = CipherSuiteNames.Create(nKeyAlg);
		}
		public void SetCipher(CipherSuiteNames dEK) {
			cipher = dEK.Copy();
		}
		public int GetKeyBits() {
			return keyBits;
		}
		public void SetKeyBits(int value) {
			keyBits = value;
		}
		public void Reset() {
			initialized = true;
			counter = 0;
		}
		public bool IsInitialized() {
			return initialized;
		}
		public long NextCounter() {
			return counter++;
		}
		public void Process(byte[] iv) {
			cipher.SetIV(iv);
		}

		public void ProcessPair(byte[] top32, byte[] iv) { 
			cipher.SetKey(top32, iv);
		}
	}
}
