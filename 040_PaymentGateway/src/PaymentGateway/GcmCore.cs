/*
 * Implements the GCM steps on a GcmState: building the multiplication table from the hash key,
 * hashing the IV into the first counter, hashing associated data, counter-mode encryption with
 * ciphertext hashing, and the final tag. The calls must come in order: Initialize, AbsorbAad with
 * the IV (phase 0), AbsorbCiphertext with header data (ending phase 0 and entering phase 1),
 * ProcessData for message bytes (entering phase 2), then ComputeTag. Each step after Initialize
 * checks the phase and pendingCount and throws CryptographicException when they do not fit. All
 * members are static, and the class keeps no instance state of its own.
 */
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
            state.hash = new byte[16];
            state.counter = new byte[16];
            state.firstCounter = new byte[16];
            state.pending = new byte[16];
            state.pendingCount = 0;
            // In phase 0, pendingCount counts IV bytes buffered in pending.
            state.phase = 0;
            // shortIv stays true only while the IV is at most 12 bytes. A 12-byte IV is then used
            // directly as the counter prefix.
            state.shortIv = true;
            // headerBits first counts IV bits, which the IV length block needs, and is reset when
            // phase 1 starts. dataBits counts message bits for the final length block.
            state.headerBits = 0;
            state.dataBits = 0;
            state.hTableLow = new UInt64[16];
            state.hTableHigh = new UInt64[16];
            state.tag = null;
            // The table depends only on the key, but it is rebuilt for every message because
            // Initialize replaces hTableLow and hTableHigh.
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
            // The hash key is the block cipher applied to a zero block. It is read big-endian into
            // high (bytes 0 to 7) and low (bytes 8 to 15).
            byte[] hashKey = new byte[16];
            AesCore.EncryptBlock(hashKey, state.keySchedule, state.rounds);
            ulong upper = ReadUInt32(hashKey, 0);
            ulong lower = ReadUInt32(hashKey, 4);
            ulong reduction;
            ulong high = upper << 32 | lower;
            upper = ReadUInt32(hashKey, 8);
            lower = ReadUInt32(hashKey, 12);
            ulong low = upper << 32 | lower;
            // Entry 8 holds the hash key itself. A table index is a 4-bit value whose top bit
            // stands for the key.
            state.hTableLow[8] = low;
            state.hTableHigh[8] = high;
            int index = 4;
            while (index > 0)
            {
                // Each pass multiplies by x in reflected bit order: the 128 bits shift right by
                // one, and the constant is XORed into the top of high when the bit shifted out of
                // low was 1. Entries 4, 2 and 1 receive the successive products.
                reduction = (low & 0x1UL) * 0xE1000000UL;
                low = high << 63 | low >> 1;
                high = high >> 1 ^ reduction << 32;
                state.hTableLow[index] = low;
                state.hTableHigh[index] = high;
                index >>= 1;
            }
            // Fills the remaining entries by linearity, since each entry index+offset is entry
            // index XOR entry offset. For example, 3 = 2 ^ 1 and 13 = 8 ^ 5. Entry 0 stays zero
            // from allocation, so index+0 keeps its own value.
            index = 2;
            while (index <= 8)
            {
                low = state.hTableLow[index];
                high = state.hTableHigh[index];
                int offset = 0;
                while (offset < index)
                {
                    state.hTableLow[index + offset] = low ^ state.hTableLow[offset];
                    state.hTableHigh[index + offset] = high ^ state.hTableHigh[offset];
                    offset++;
                }
                index <<= 1;
            }
        }

        /// <summary>
        /// This absorbs the IV in phase 0. Whole 16-byte blocks are hashed directly when nothing is
        /// pending; leftover bytes wait in pending for the next call or for AbsorbCiphertext.
        /// </summary>
        public static void AbsorbAad(GcmState state, byte[] data)
        {
            if (!(state.phase == 0))
            {
                throw new CryptographicException("Invalid call.");
            }
            // pendingCount must be between 0 and 15, because a pending block is hashed as soon as
            // it fills.
            if (!(state.pendingCount >= 0 && state.pendingCount < 16))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(data != null))
            {
                data = new byte[0];
            }
            // Once more than 12 IV bytes have arrived in total, the short path is ruled out. The
            // sum is taken as a long so a huge array cannot overflow it.
            if (data.Length + (long)state.pendingCount > 12)
            {
                state.shortIv = false;
            }
            int position = 0;
            int source = 0;
            // Whole blocks are hashed straight from data only when nothing is pending. data.Length
            // & 0x7ffffff0 rounds down to a multiple of 16, so a 20-byte IV hashes one block here
            // and leaves 4 bytes for the loop below.
            if (state.pendingCount == 0)
            {
                position = 0;
                while (position < (data.Length & 0x7ffffff0))
                {
                    int k = 0;
                    while (k < 16)
                    {
                        state.hash[k] ^= data[position + k];
                        k++;
                    }
                    GaloisMultiply(state, state.hash);
                    state.headerBits += 128;
                    position += 16;
                }
                source += position;
            }
            // position counts processed bytes and source indexes data. After the fast path both
            // equal the bytes already hashed.
            while (position < data.Length)
            {
                state.pending[state.pendingCount] = data[source];
                source++;
                state.pendingCount++;
                if (state.pendingCount == 16)
                {
                    int k = 0;
                    while (k < 16)
                    {
                        state.hash[k] ^= state.pending[k];
                        k++;
                    }
                    GaloisMultiply(state, state.hash);
                    state.pendingCount = 0;
                    state.headerBits += 128;
                }
                position++;
            }
        }

        /// <summary>
        /// The first call in phase 0 ends the IV step and derives the initial counter J0. After
        /// that, data is hashed as header bytes in phase 1, and partial blocks build up in hash
        /// itself.
        /// </summary>
        public static void AbsorbCiphertext(GcmState state, byte[] data)
        {
            if (state.pendingCount > 16 || state.pendingCount < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (state.phase == 0)
            {
                // Only an IV of exactly 12 bytes takes this path; a shorter one keeps shortIv set
                // but goes through the hash below. The counter becomes those 12 bytes followed by
                // 00 00 00 01.
                if (state.shortIv && state.pendingCount == 12)
                {
                    Buffer.BlockCopy(state.pending, 0, state.counter, 0, 12);
                    state.counter[12] = 0;
                    state.counter[13] = 0;
                    state.counter[14] = 0;
                    state.counter[15] = 1;
                }
                else
                {
                    // Otherwise J0 is the hash of the IV: the last partial block is zero-padded by
                    // leaving the rest of hash unchanged, then a length block of 8 zero bytes and
                    // the IV bit length is folded in. For a 16-byte IV nothing is pending here,
                    // headerBits is 128, and the length block ends in 00 00 00 80.
                    int g = 0;
                    while (g < state.pendingCount)
                    {
                        state.hash[g] ^= state.pending[g];
                        g++;
                    }
                    if (state.pendingCount != 0)
                    {
                        state.headerBits += state.pendingCount * 8;
                        GaloisMultiply(state, state.hash);
                    }
                    g = 0;
                    while (g < 8)
                    {
                        state.pending[g] = 0;
                        g++;
                    }
                    WriteUInt32((uint)(state.headerBits >> 32), state.pending, 8);
                    WriteUInt32((uint)state.headerBits, state.pending, 12);
                    g = 0;
                    while (g < 16)
                    {
                        state.hash[g] ^= state.pending[g];
                        g++;
                    }
                    GaloisMultiply(state, state.hash);
                    Buffer.BlockCopy(state.hash, 0, state.counter, 0, 16);
                    // hash is cleared so header hashing starts from zero.
                    state.hash = new byte[16];
                }
                // J0 is kept in firstCounter because it encrypts the final hash in ComputeTag. Data counters
                // start from J0 + 1.
                Buffer.BlockCopy(state.counter, 0, state.firstCounter, 0, 16);
                state.pending = new byte[16];
                state.pendingCount = 0;
                // headerBits is reset here so that from now on it counts header bits only, not IV bits.
                state.headerBits = 0;
                state.phase = 1;
            }
            // From here on, pendingCount is the number of header bytes already XORed into the
            // current hash block.
            if (!(state.phase == 1 && state.pendingCount < 16))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(data != null))
            {
                data = new byte[0];
            }
            int position = 0;
            int source = 0;
            // Uses the same whole-block shortcut as the IV step, valid only when no partial header
            // block is open.
            if (state.pendingCount == 0)
            {
                position = 0;
                while (position < (data.Length & 0x7ffffff0))
                {
                    int l = 0;
                    while (l < 16)
                    {
                        state.hash[l] ^= data[position + l];
                        l++;
                    }
                    GaloisMultiply(state, state.hash);
                    state.headerBits += 128;
                    position += 16;
                }
                source += position;
            }
            while (position < data.Length)
            {
                // Partial header bytes are XORed straight into hash, so nothing is buffered in pending in
                // this phase.
                state.hash[state.pendingCount] ^= data[source];
                source++;
                state.pendingCount++;
                if (state.pendingCount == 16)
                {
                    GaloisMultiply(state, state.hash);
                    state.pendingCount = 0;
                    state.headerBits += 128;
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
            if (state.pendingCount > 16 || state.pendingCount < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (state.phase == 1)
            {
                if (state.pendingCount != 0)
                {
                    // A partial header block is padded with zeros: the remaining bytes of hash are
                    // left unchanged before the multiply.
                    state.headerBits += state.pendingCount * 8;
                    GaloisMultiply(state, state.hash);
                }
                // The first data counter is J0 + 1, and its encryption becomes the keystream in
                // pending. From here on pending holds keystream bytes and pendingCount how many of
                // them are used.
                IncrementCounter(state.counter);
                Buffer.BlockCopy(state.counter, 0, state.pending, 0, 16);
                AesCore.EncryptBlock(state.pending, state.keySchedule, state.rounds);
                state.pendingCount = 0;
                state.phase = 2;
            }
            if (!(state.phase == 2))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(plainText != null))
            {
                plainText = new byte[0];
            }
            int position = 0;
            // The block fast path runs only when the current keystream block is still unused.
            if (state.pendingCount == 0)
            {
                if (encrypt)
                {
                    position = 0;
                    while (position < (plainText.Length & 0x7ffffff0))
                    {
                        int l = 0;
                        while (l < 16)
                        {
                            // The ciphertext is what gets hashed, so encryption XORs first and
                            // then hashes the result.
                            cipherText[position + l] = (byte)(plainText[position + l] ^ state.pending[l]);
                            state.hash[l] ^= cipherText[position + l];
                            l++;
                        }
                        state.dataBits += 128;
                        GaloisMultiply(state, state.hash);
                        IncrementCounter(state.counter);
                        Buffer.BlockCopy(state.counter, 0, state.pending, 0, 16);
                        AesCore.EncryptBlock(state.pending, state.keySchedule, state.rounds);
                        position += 16;
                    }
                }
                else
                {
                    position = 0;
                    // The length comes from plainText in both directions. DecryptBuffer sizes its
                    // output to its input, so the two arrays match.
                    while (position < (plainText.Length & 0x7ffffff0))
                    {
                        int l = 0;
                        while (l < 16)
                        {
                            // Decryption hashes the incoming ciphertext before writing plaintext,
                            // which keeps the hash right even if both arrays are the same.
                            state.hash[l] ^= cipherText[position + l];
                            plainText[position + l] = (byte)(cipherText[position + l] ^ state.pending[l]);
                            l++;
                        }
                        state.dataBits += 128;
                        GaloisMultiply(state, state.hash);
                        IncrementCounter(state.counter);
                        Buffer.BlockCopy(state.counter, 0, state.pending, 0, 16);
                        AesCore.EncryptBlock(state.pending, state.keySchedule, state.rounds);
                        position += 16;
                    }
                }
            }
            byte hashed;
            // Example: 20 bytes with an unused keystream block take one block in the fast path and
            // 4 bytes here, leaving pendingCount at 4. A following 12-byte call skips the fast
            // path and brings pendingCount to 16.
            while (position < plainText.Length)
            {
                // A new keystream block is generated only when the next byte is needed, so a call
                // that ends on a block boundary leaves pendingCount at 16 for the next call.
                if (state.pendingCount == 16)
                {
                    state.dataBits += 128;
                    GaloisMultiply(state, state.hash);
                    IncrementCounter(state.counter);
                    Buffer.BlockCopy(state.counter, 0, state.pending, 0, 16);
                    AesCore.EncryptBlock(state.pending, state.keySchedule, state.rounds);
                    state.pendingCount = 0;
                }
                if (encrypt)
                {
                    cipherText[position] = (byte)(plainText[position] ^ state.pending[state.pendingCount]);
                    hashed = cipherText[position];
                }
                else
                {
                    // The ciphertext byte is read before the plaintext byte is written, for the
                    // same reason as in the block loop.
                    hashed = cipherText[position];
                    plainText[position] = (byte)(cipherText[position] ^ state.pending[state.pendingCount]);
                }
                state.hash[state.pendingCount++] ^= hashed;
                position++;
            }
        }

        //
        //   ComputeTag - Finalizes the authentication of the
        //       message and generates the tag.
        //

        public static void ComputeTag(GcmState state, byte[] tag)
        {
            if (state.pendingCount > 16 || state.pendingCount < 0)
            {
                throw new CryptographicException("Invalid arguments.");
            }
            if (!(state.phase == 2))
            {
                throw new CryptographicException("Invalid arguments.");
            }
            // Flushes the last data block, whether partial or a deferred full one. A pendingCount
            // of 16 adds 128 bits, a count of 5 adds 40, and untouched hash bytes act as zero
            // padding.
            if (state.pendingCount != 0)
            {
                state.dataBits += state.pendingCount * 8;
                GaloisMultiply(state, state.hash);
            }
            // The length block is the header bit count and then the data bit count, each a
            // big-endian 64-bit value.
            WriteUInt32((uint)(state.headerBits >> 32), state.pending, 0);
            WriteUInt32((uint)state.headerBits, state.pending, 4);
            WriteUInt32((uint)(state.dataBits >> 32), state.pending, 8);
            WriteUInt32((uint)state.dataBits, state.pending, 12);
            int i = 0;
            while (i < 16)
            {
                state.hash[i] ^= state.pending[i];
                i++;
            }
            GaloisMultiply(state, state.hash);
            // The tag is the hash XOR the encryption of J0. This overwrites pending, so the
            // keystream is gone after the tag.
            Buffer.BlockCopy(state.firstCounter, 0, state.pending, 0, 16);
            AesCore.EncryptBlock(state.pending, state.keySchedule, state.rounds);
            int k = 0;
            // At most 16 bytes are written, and a shorter array keeps the leading bytes, for
            // example 12 for a 96-bit tag.
            while (k < 16 && k < tag.Length)
            {
                tag[k] = (byte)(state.pending[k] ^ state.hash[k]);
                k++;
            }
        }

        private static ulong ReadUInt32(byte[] buffer, int offset)
        {
            // The int shifts sign-extend when converted to ulong (a 0x80 byte shifted by 24 is
            // negative), so each term is masked back to its own 8 bits. Bytes are read big-endian.
            return (ulong)(buffer[offset] << 24) & 0xFF000000UL
                | (ulong)(buffer[offset + 1] << 16) & 0x00FF0000UL
                | (ulong)(buffer[offset + 2] << 8) & 0x0000FF00UL
                | buffer[offset + 3] & 0xFFUL;
        }

        private static void WriteUInt32(uint value, byte[] buffer, int offset)
        {
            // Writes value big-endian into bytes offset through offset+3.
            buffer[offset] = (byte)(value >> 24);
            buffer[offset + 1] = (byte)(value >> 16);
            buffer[offset + 2] = (byte)(value >> 8);
            buffer[offset + 3] = (byte)value;
        }

        private static void GaloisMultiply(GcmState state, byte[] block)
        {
            // Multiplies block by the hash key four bits at a time, from the last byte to the
            // first, low nibble before high nibble. Each nibble after the first shifts the 128-bit
            // value right by 4, folds the four bits shifted out back in at the top of high through
            // ReductionTable, and XORs in that nibble's table entry. All 32 nibbles are handled,
            // and the result overwrites block big-endian.
            byte lowNibble = (byte)(block[15] & 15);
            byte highNibble;
            ulong high;
            ulong low = state.hTableLow[lowNibble];
            high = state.hTableHigh[lowNibble];
            uint remainder;
            int index = 15;
            while (index >= 0)
            {
                lowNibble = (byte)(block[index] & 15);
                highNibble = (byte)((block[index] & 255) >> 4);
                // Skips the shift for the low nibble of byte 15, whose entry was loaded before the
                // loop.
                if (index != 15)
                {
                    remainder = (uint)(low & 0xFUL);
                    low = high << 60 | low >> 4;
                    high >>= 4;
                    high ^= ReductionTable[remainder] << 48;
                    low ^= state.hTableLow[lowNibble];
                    high ^= state.hTableHigh[lowNibble];
                }
                remainder = (uint)(low & 0xFUL);
                low = high << 60 | low >> 4;
                high >>= 4;
                high ^= ReductionTable[remainder] << 48;
                low ^= state.hTableLow[highNibble];
                high ^= state.hTableHigh[highNibble];
                index--;
            }
            WriteUInt32((uint)(high >> 32), block, 0);
            WriteUInt32((uint)high, block, 4);
            WriteUInt32((uint)(low >> 32), block, 8);
            WriteUInt32((uint)low, block, 12);
        }

        private static void IncrementCounter(byte[] counter)
        {
            // Only the last four bytes change, as a big-endian 32-bit value that wraps without
            // carrying into byte 11. For example, 00 00 00 FF becomes 00 00 01 00, and FF FF FF FF
            // becomes 00 00 00 00.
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
        /// Indexed by the four bits shifted out of low in GaloisMultiply. Each value is shifted
        /// into the top 16 bits of high.
        /// </summary>
        private static UInt64[] ReductionTable = new UInt64[]
        {
            0x0000UL, 0x1C20UL, 0x3840UL, 0x2460UL, 0x7080UL, 0x6CA0UL, 0x48C0UL, 0x54E0UL,
            0xE100UL, 0xFD20UL, 0xD940UL, 0xC560UL, 0x9180UL, 0x8DA0UL, 0xA9C0UL, 0xB5E0UL
        };
    }
}
