/*
 * Provides Galois/Counter Mode authenticated encryption over the AesCore block cipher: encryption
 * yields ciphertext plus a tag, and decryption checks a supplied tag before handing back
 * plaintext. Each transform expands the key once and keeps all running hash, counter and keystream
 * data in its own GcmState, which the static GcmCore steps advance. On the first block a transform
 * initialises the state, feeds it the IV and then the associated data, and later blocks go
 * straight to GcmCore.ProcessData. TransformFinalBlock handles the last bytes and then computes
 * the tag, which the encryptor exposes and the decryptor compares.
 */
using System;
using System.Windows.Forms;
using System.Security.Cryptography;

namespace PaymentGateway
{
    internal class GcmCipher : IAuthenticatedCipher
    {
        public GcmCipher()
        {
            // Blocks are always 128 bits; keys may be 128 to 256 bits in 8-bit steps, and the
            // sizes kept in legalTagSizes run from 96 to 128 bits.
            this.LegalBlockSizesValue = new KeySizes[] { new KeySizes(128, 128, 0) };
            this.LegalKeySizesValue = new KeySizes[] { new KeySizes(128, 256, 8) };
            this.legalTagSizes = new KeySizes[] { new KeySizes(96, 128, 8) };
            KeySizeValue = 128;
            BlockSizeValue = 128;
            FeedbackSizeValue = 128;
            // A CryptographicException from SetTagSize(96) is swallowed, so the object is still built even
            // when that call rejects the value.
            try
            {
                this.SetTagSize(96);
            }
            catch (CryptographicException)
            {
            }
        }

        // Public Methods

        public override void GenerateKey()
        {
            // KeySizeValue is in bits, so the default 128 yields a 16-byte key.
            this.SetKey(AlgorithmHelper.CreateRandomBytes(KeySizeValue / 8));
        }

        public override void GenerateIV()
        {
            // A 12-byte IV is the one length GcmCore uses directly as a counter prefix instead of
            // hashing it.
            SetIV(AlgorithmHelper.CreateRandomBytes(12));
        }

        /// <summary>
        /// The tag size is read from the algorithm at this point, so the encryptor keeps the size
        /// that was set when it was created.
        /// </summary>
        public override ISecureTransform CreateEncryptor(byte[] key, byte[] iv, byte[] associatedData)
        {
            // int : Length of authentication tag
            return new GcmEncryptor(key, iv, associatedData, this.GetTagSize());
        }

        public override ISecureTransform CreateDecryptor(byte[] key, byte[] iv, byte[] associatedData, byte[] tag)
        {
            // The expected tag is given up front or later through SetInput, because DecryptFinal
            // compares against it.
            return new GcmDecryptor(key, iv, associatedData, tag);
        }

        // Private Class GcmEncryptor - for Encryption

        private sealed class GcmEncryptor : BlockCipherEncryptor, ISecureTransform
        {
            /// <summary>
            /// Holds the per-message hash, counter and keystream state shared with GcmCore. A phase
            /// value of 2 means data processing has begun.
            /// </summary>
            private GcmState state = new GcmState();
            private byte[] iv = null;
            private byte[] associatedData = null;
            /// <summary>
            /// Tag length in bits. The constructor argument replaces the default.
            /// </summary>
            private int tagSizeBits = 96;

            internal GcmEncryptor(byte[] key, byte[] iv, byte[] associatedData, int tagSizeBits)
                : base(iv, 16, 16, CipherMode.CBC, PaddingMode.None)
            {
                canTransformMultipleBlocks = true;
                canReuseTransform = true;
                this.streamMode = true;
                this.state.keySchedule = new UInt32[64];
                this.iv = iv;
                this.associatedData = associatedData;
                this.tagSizeBits = tagSizeBits;
                // Expands the key once into state.keySchedule. The round count or schedule result is kept
                // in state.rounds, and both are passed to every AesCore.EncryptBlock block encryption.
                this.state.rounds = AesCore.ExpandKey(key, this.state.keySchedule, new UInt32[64]);
            }

            protected override void ProcessBlock()
            {
                // The block field is replaced with a new array rather than written into.
                block = this.EncryptBuffer(block);
            }

            private byte[] EncryptBuffer(byte[] input)
            {
                // Setup runs only until ProcessData moves the phase to 2, so later blocks skip it.
                // The order Initialize, IV, associated data is required because each GcmCore call
                // checks the phase the previous one left.
                if (this.state.phase != 2)
                {
                    GcmCore.Initialize(this.state);
                    GcmCore.AbsorbAad(this.state, this.iv);
                    GcmCore.AbsorbCiphertext(this.state, this.associatedData);
                }
                byte[] output = new byte[input.Length];
                // Plaintext goes in and ciphertext comes out. The decryptor passes the same two
                // arrays the other way round.
                GcmCore.ProcessData(this.state, input, output, true);
                return output;
            }

            private byte[] EncryptFinal(byte[] input, int offset, int count)
            {
                if (offset + count > input.Length)
                {
                    throw new System.Exception("Offset and length combination goes beyond bounds of array.");
                }
                byte[] result = new byte[count];
                byte[] block = new byte[count];
                Buffer.BlockCopy(input, offset, block, 0, count);
                result = this.EncryptBuffer(block);
                // tagSizeBits / 8 sets how many bytes ComputeTag writes. With the default 96 bits,
                // 12 of the 16 computed bytes are kept.
                byte[] tag = new byte[this.tagSizeBits / 8];
                GcmCore.ComputeTag(this.state, tag);
                // Kept so GetOutput can return it. Until the final block it is null, because
                // Initialize clears it.
                this.state.tag = tag;
                return result;
            }

            public override byte[] TransformFinalBlock(byte[] input, int offset, int count)
            {
                return this.EncryptFinal(input, offset, count);
            }

            public byte[] GetOutput()
            {
                return this.state.tag;
            }

            /// <summary>
            /// The encryptor produces its tag rather than receiving one, so input here is ignored.
            /// </summary>
            public void SetInput(byte[] value)
            {
            }
        }

        // Private Class GcmDecryptor - for Decryption

        private sealed class GcmDecryptor : BlockCipherDecryptor, ISecureTransform
        {
            private GcmState state = new GcmState();
            private byte[] iv = null;
            private byte[] associatedData = null;
            /// <summary>
            /// Expected tag from the caller, checked in DecryptFinal.
            /// </summary>
            private byte[] tag = null;

            internal GcmDecryptor(byte[] key, byte[] iv, byte[] associatedData, byte[] tag)
                : base(iv, 16, 16, CipherMode.CBC, PaddingMode.None)
            {
                canTransformMultipleBlocks = true;
                canReuseTransform = true;
                this.streamMode = true;
                this.state.keySchedule = new UInt32[64];
                this.iv = iv;
                this.associatedData = associatedData;
                this.tag = tag;
                this.state.rounds = AesCore.ExpandKey(key, this.state.keySchedule, new UInt32[64]);
            }

            protected override void ProcessBlock()
            {
                this.block = this.DecryptBuffer(this.block);
            }

            private byte[] DecryptBuffer(byte[] input)
            {
                if (this.state.phase != 2)
                {
                    GcmCore.Initialize(this.state);
                    GcmCore.AbsorbAad(this.state, this.iv);
                    GcmCore.AbsorbCiphertext(this.state, this.associatedData);
                }
                byte[] output = new byte[input.Length];
                // Argument order is reversed against the encryptor: output fills the plaintext
                // slot and input the ciphertext slot, so the hash still covers the received
                // ciphertext.
                GcmCore.ProcessData(this.state, output, input, false);
                return output;
            }

            private byte[] DecryptFinal(byte[] input, int offset, int count)
            {
                if (!(offset + count <= input.Length))
                {
                    throw new System.Exception("Offset and length combination goes beyond bounds of array.");
                }
                if (!(this.tag.Length > 0))
                {
                    throw new CodedException("Tag must be specified.");
                }
                // Tags shorter than the smallest size kept in u (96 bits) are refused.
                if (this.tag.Length < 12)
                {
                    throw new CodedException("Tag is too short.");
                }
                byte[] block = new byte[count];
                Buffer.BlockCopy(input, offset, block, 0, count);
                byte[] result = this.DecryptBuffer(block);
                // The computed tag is cut to the supplied tag's length, so a 12-byte tag is
                // checked against the first 12 bytes of the full result.
                byte[] computedTag = new byte[this.tag.Length];
                GcmCore.ComputeTag(this.state, computedTag);
                // Every byte is compared and the differences are ORed together, so the loop takes
                // the same number of steps wherever a mismatch lies.
                int difference = 0;
                int index = 0;
                while (index < this.tag.Length)
                {
                    difference |= computedTag[index] ^ this.tag[index];
                    index++;
                }
                if (difference != 0)
                {
                    // The decrypted bytes are wiped before throwing, so unauthenticated plaintext
                    // does not stay in the array.
                    Array.Clear(result, 0, result.Length);
                    throw new CodedException(2001, "Failed to decrypt: invalid cipher/tag.");
                }
                return result;
            }

            // Method Overrides

            public override byte[] TransformFinalBlock(byte[] input, int offset, int count)
            {
                return this.DecryptFinal(input, offset, count);
            }

            public byte[] GetOutput()
            {
                return this.tag;
            }

            public void SetInput(byte[] value)
            {
                // Lets the caller supply or replace the expected tag after creation. It must be
                // set before TransformFinalBlock.
                this.tag = value;
            }
        }
    }
}
