using System;
using System.Windows.Forms;
using System.Security.Cryptography;

namespace PaymentGateway
{
    internal sealed class GcmCore : GcmCipher
    {
        public GcmCore()
        {
        }

        //
        //   Initialize - Helper function called to initialize the state.
        //
        //       This function must be called to set the state to its
        //       initial state before each new message.
        //

        internal static void Initialize(GcmState state)
        {
            state.S = new byte[16];
            state.i = new byte[16];
            state.R = new byte[16];
            state.U = new byte[16];
            state.q = 0;
            state.V = 0;
            // v stays true only while the IV is at most 12 bytes. A 12-byte IV is then used
            // directly as the counter prefix.
            state.v = true;
            state.m = 0;
            state.s = 0;
            state.G = new UInt64[16];
            state.j = new UInt64[16];
            state.E = null;
            // The table depends only on the key, but it is rebuilt for every message because
            // Initialize replaces G and j.
            ComputeHashTable(state);
        }

        //
        //   ComputeHashTable - Helper function called to calculate the values
        //       used in the computation of the GHASH.
        //       The values calculated are multiples of H (the hash
        //       key) generated from the key.
        //

        private static void ComputeHashTable(GcmState state)
        {
            byte[] hashKey = new byte[16];
            // H is the encryption of the all-zero block under the key.
            AesCore.x(hashKey, state.gb, state.p);
            ulong upper = ReadUInt32(hashKey, 0);
            ulong lower = ReadUInt32(hashKey, 4);
            ulong reduction;
            ulong high = upper << 32 | lower;
            upper = ReadUInt32(hashKey, 8);
            lower = ReadUInt32(hashKey, 12);
            ulong low = upper << 32 | lower;
            state.G[8] = low;
            state.j[8] = high;
            int index = 4;
            while (index > 0)
            {
                // If a 1 bit falls off the low end, the reduction constant is folded back into the
                // top bits of the high half.
                reduction = (low & 0x1UL) * 0xE1000000UL;
                low = high << 63 | low >> 1;
                high = high >> 1 ^ reduction << 32;
                state.G[index] = low;
                state.j[index] = high;
                index >>= 1;
            }
            index = 2;
            while (index <= 8)
            {
                low = state.G[index];
                high = state.j[index];
                int offset = 0;
                while (offset < index)
                {
                    state.G[index + offset] = low ^ state.G[offset];
                    state.j[index + offset] = high ^ state.j[offset];
                    offset++;
                }
                index <<= 1;
            }
        }

        /// <summary>
        /// This absorbs the IV in phase 0. Whole 16-byte blocks are hashed directly when nothing is
        /// pending; leftover bytes wait in U for the next call or for AbsorbCiphertext.
        /// </summary>
        public static void AbsorbAad(GcmState state, byte[] data)
        {
            if (!(state.V == 0))
            {
                throw new CryptographicException("Invalid call.");
            }
            if (!(state.q >= 0 && state.q < 16))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(data != null))
            {
                data = new byte[0];
            }
            // Any IV longer than 12 bytes, counting bytes already pending, disables the direct
            // 12-byte counter shortcut.
            if (data.Length + (long)state.q > 12)
            {
                state.v = false;
            }
            int position = 0;
            int source = 0;
            if (state.q == 0)
            {
                position = 0;
                // Masking with 0x7ffffff0 rounds the length down to a multiple of 16; for example,
                // 37 gives 32, so the fast loop reads only whole blocks.
                while (position < (data.Length & 0x7ffffff0))
                {
                    int k = 0;
                    while (k < 16)
                    {
                        state.S[k] ^= data[position + k];
                        k++;
                    }
                    GaloisMultiply(state, state.S);
                    state.m += 128;
                    position += 16;
                }
                source += position;
            }
            while (position < data.Length)
            {
                state.U[state.q] = data[source];
                source++;
                state.q++;
                if (state.q == 16)
                {
                    int k = 0;
                    while (k < 16)
                    {
                        state.S[k] ^= state.U[k];
                        k++;
                    }
                    GaloisMultiply(state, state.S);
                    state.q = 0;
                    state.m += 128;
                }
                position++;
            }
        }

        /// <summary>
        /// The first call in phase 0 ends the IV step and derives the initial counter J0. After
        /// that, data is hashed as header bytes in phase 1, and partial blocks build up in S
        /// itself.
        /// </summary>
        public static void AbsorbCiphertext(GcmState state, byte[] data)
        {
            if (state.q > 16 || state.q < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (state.V == 0)
            {
                // A 12-byte IV becomes IV || 00 00 00 01. Any other length is hashed with its
                // 64-bit bit length to give J0.
                if (state.v && state.q == 12)
                {
                    Buffer.BlockCopy(state.U, 0, state.i, 0, 12);
                    state.i[12] = 0;
                    state.i[13] = 0;
                    state.i[14] = 0;
                    state.i[15] = 1;
                }
                else
                {
                    int g = 0;
                    while (g < state.q)
                    {
                        state.S[g] ^= state.U[g];
                        g++;
                    }
                    if (state.q != 0)
                    {
                        // The bit count grows by the partial bytes; for example, 5 pending bytes
                        // add 40 bits.
                        state.m += state.q * 8;
                        GaloisMultiply(state, state.S);
                    }
                    g = 0;
                    while (g < 8)
                    {
                        state.U[g] = 0;
                        g++;
                    }
                    WriteUInt32((uint)(state.m >> 32), state.U, 8);
                    WriteUInt32((uint)state.m, state.U, 12);
                    g = 0;
                    while (g < 16)
                    {
                        state.S[g] ^= state.U[g];
                        g++;
                    }
                    GaloisMultiply(state, state.S);
                    Buffer.BlockCopy(state.S, 0, state.i, 0, 16);
                    state.S = new byte[16];
                }
                // J0 is kept in R because it encrypts the final hash in ComputeTag. Data counters
                // start from J0 + 1.
                Buffer.BlockCopy(state.i, 0, state.R, 0, 16);
                state.U = new byte[16];
                state.q = 0;
                // m is reset here so that from now on it counts header bits only, not IV bits.
                state.m = 0;
                state.V = 1;
            }
            if (!(state.V == 1 && state.q < 16))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(data != null))
            {
                data = new byte[0];
            }
            int position = 0;
            int source = 0;
            if (state.q == 0)
            {
                position = 0;
                while (position < (data.Length & 0x7ffffff0))
                {
                    int l = 0;
                    while (l < 16)
                    {
                        state.S[l] ^= data[position + l];
                        l++;
                    }
                    GaloisMultiply(state, state.S);
                    state.m += 128;
                    position += 16;
                }
                source += position;
            }
            while (position < data.Length)
            {
                // Partial header bytes are XORed straight into S, so nothing is buffered in U in
                // this phase.
                state.S[state.q] ^= data[source];
                source++;
                state.q++;
                if (state.q == 16)
                {
                    GaloisMultiply(state, state.S);
                    state.q = 0;
                    state.m += 128;
                }
                position++;
            }
        }

        //
        //   ProcessData - encrypts or decrypts a buffer with the counter
        //       stream and folds the ciphertext into the authentication.
        //

        public static void ProcessData(GcmState state, byte[] plainText, byte[] cipherText, bool encrypt)
        {
            if (state.q > 16 || state.q < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (state.V == 1)
            {
                if (state.q != 0)
                {
                    // A partial header block is padded with zeros: the remaining bytes of S are
                    // left unchanged before the multiply.
                    state.m += state.q * 8;
                    GaloisMultiply(state, state.S);
                }
                IncrementCounter(state.i);
                Buffer.BlockCopy(state.i, 0, state.U, 0, 16);
                AesCore.x(state.U, state.gb, state.p);
                state.q = 0;
                state.V = 2;
            }
            if (!(state.V == 2))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(plainText != null))
            {
                plainText = new byte[0];
            }
            int position = 0;
            if (state.q == 0)
            {
                if (encrypt)
                {
                    position = 0;
                    while (position < (plainText.Length & 0x7ffffff0))
                    {
                        int l = 0;
                        while (l < 16)
                        {
                            // On encryption the output byte is hashed. On decryption the input
                            // byte is hashed before it is decrypted, so both directions hash the
                            // ciphertext.
                            cipherText[position + l] = (byte)(plainText[position + l] ^ state.U[l]);
                            state.S[l] ^= cipherText[position + l];
                            l++;
                        }
                        state.s += 128;
                        GaloisMultiply(state, state.S);
                        IncrementCounter(state.i);
                        Buffer.BlockCopy(state.i, 0, state.U, 0, 16);
                        AesCore.x(state.U, state.gb, state.p);
                        position += 16;
                    }
                }
                else
                {
                    position = 0;
                    while (position < (plainText.Length & 0x7ffffff0))
                    {
                        int l = 0;
                        while (l < 16)
                        {
                            state.S[l] ^= cipherText[position + l];
                            plainText[position + l] = (byte)(cipherText[position + l] ^ state.U[l]);
                            l++;
                        }
                        state.s += 128;
                        GaloisMultiply(state, state.S);
                        IncrementCounter(state.i);
                        Buffer.BlockCopy(state.i, 0, state.U, 0, 16);
                        AesCore.x(state.U, state.gb, state.p);
                        position += 16;
                    }
                }
            }
            byte hashed;
            while (position < plainText.Length)
            {
                // A new keystream block is generated only when the next byte is needed, so a call
                // that ends on a block boundary leaves q at 16 for the next call.
                if (state.q == 16)
                {
                    state.s += 128;
                    GaloisMultiply(state, state.S);
                    IncrementCounter(state.i);
                    Buffer.BlockCopy(state.i, 0, state.U, 0, 16);
                    AesCore.x(state.U, state.gb, state.p);
                    state.q = 0;
                }
                if (encrypt)
                {
                    cipherText[position] = (byte)(plainText[position] ^ state.U[state.q]);
                    hashed = cipherText[position];
                }
                else
                {
                    hashed = cipherText[position];
                    plainText[position] = (byte)(cipherText[position] ^ state.U[state.q]);
                }
                state.S[state.q++] ^= hashed;
                position++;
            }
        }

        //
        //   ComputeTag - Finalizes the authentication of the
        //       message and generates the tag.
        //

        public static void ComputeTag(GcmState state, byte[] tag)
        {
            if (state.q > 16 || state.q < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(state.V == 2))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (state.q != 0)
            {
                state.s += state.q * 8;
                GaloisMultiply(state, state.S);
            }
            WriteUInt32((uint)(state.m >> 32), state.U, 0);
            WriteUInt32((uint)state.m, state.U, 4);
            WriteUInt32((uint)(state.s >> 32), state.U, 8);
            WriteUInt32((uint)state.s, state.U, 12);
            int i = 0;
            while (i < 16)
            {
                state.S[i] ^= state.U[i];
                i++;
            }
            GaloisMultiply(state, state.S);
            Buffer.BlockCopy(state.R, 0, state.U, 0, 16);
            AesCore.x(state.U, state.gb, state.p);
            int k = 0;
            while (k < 16 && k < tag.Length)
            {
                tag[k] = (byte)(state.U[k] ^ state.S[k]);
                k++;
            }
        }

        /// <summary>
        /// Reads four bytes as a big-endian unsigned value; for example, 01 02 03 04 gives
        /// 0x01020304.
        /// </summary>
        private static ulong ReadUInt32(byte[] buffer, int offset)
        {
            return (ulong)(buffer[offset] << 24) & 0xFF000000UL
                | (ulong)(buffer[offset + 1] << 16) & 0x00FF0000UL
                | (ulong)(buffer[offset + 2] << 8) & 0x0000FF00UL
                | buffer[offset + 3] & 0xFFUL;
        }

        private static void WriteUInt32(uint value, byte[] buffer, int offset)
        {
            buffer[offset] = (byte)(value >> 24);
            buffer[offset + 1] = (byte)(value >> 16);
            buffer[offset + 2] = (byte)(value >> 8);
            buffer[offset + 3] = (byte)value;
        }

        /// <summary>
        /// Multiplies block by H in place, one 4-bit digit at a time from the last byte to the
        /// first, using the table of multiples of H. Each 4-bit shift folds the bits that drop off
        /// back in through ReductionTable.
        /// </summary>
        private static void GaloisMultiply(GcmState state, byte[] block)
        {
            byte lowNibble = (byte)(block[15] & 15);
            byte highNibble;
            ulong high;
            ulong low = state.G[lowNibble];
            high = state.j[lowNibble];
            uint remainder;
            int index = 15;
            while (index >= 0)
            {
                lowNibble = (byte)(block[index] & 15);
                highNibble = (byte)((block[index] & 255) >> 4);
                if (index != 15)
                {
                    remainder = (uint)(low & 0xFUL);
                    low = high << 60 | low >> 4;
                    high >>= 4;
                    high ^= ReductionTable[remainder] << 48;
                    low ^= state.G[lowNibble];
                    high ^= state.j[lowNibble];
                }
                remainder = (uint)(low & 0xFUL);
                low = high << 60 | low >> 4;
                high >>= 4;
                high ^= ReductionTable[remainder] << 48;
                low ^= state.G[highNibble];
                high ^= state.j[highNibble];
                index--;
            }
            WriteUInt32((uint)(high >> 32), block, 0);
            WriteUInt32((uint)high, block, 4);
            WriteUInt32((uint)(low >> 32), block, 8);
            WriteUInt32((uint)low, block, 12);
        }

        /// <summary>
        /// Only the last four bytes form the counter. They increase as a big-endian number and wrap
        /// to zero after FF FF FF FF without touching the first 12 bytes.
        /// </summary>
        private static void IncrementCounter(byte[] counter)
        {
            int index = 15;
            while (index >= 12)
            {
                counter[index]++;
                if (counter[index] != 0)
                {
                    return;
                }
                index--;
            }
        }

        /// <summary>
        /// Indexed by the four bits shifted out in GaloisMultiply; the entry is moved into the top
        /// 16 bits of the high half.
        /// </summary>
        private static UInt64[] ReductionTable = new UInt64[]
        {
            0x0000UL, 0x1C20UL, 0x3840UL, 0x2460UL, 0x7080UL, 0x6CA0UL, 0x48C0UL, 0x54E0UL,
            0xE100UL, 0xFD20UL, 0xD940UL, 0xC560UL, 0x9180UL, 0x8DA0UL, 0xA9C0UL, 0xB5E0UL
        };
    }
}
