/*
 * Keeps three 32-bit key registers that all start at zero. UpdateKeys mixes each byte into them
 * through Crc32 and a multiply-add step, and GetKeyStreamByte derives one output byte from key2's
 * low 16 bits.
 */
using System;

namespace PaymentGateway {
	internal sealed class CryptoKeys
	{        
		private uint key0 = 0;
        private uint key1 = 0;
        private uint key2 = 0;

        public CryptoKeys()
        {
        }

		public byte GetKeyStreamByte() 
		{			
			uint temp = (key2 & 65535) | 2;
			return ((System.Byte)((temp * (temp ^ 1)) >> 8));
		}
        public void UpdateKeys(byte value)
        {
			key0 = Crc32.Update(key0, value);
			key1 += (key0 & 255);
			key1 = key1 * 134775813 + 1;
			key2 = Crc32.Update(key2, (System.Byte)(key1 >> 24));
        }
    }
}
