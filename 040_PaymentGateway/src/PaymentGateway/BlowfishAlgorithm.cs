/*
 * Wraps the Blowfish block cipher for CipherAlgorithmBase. The algorithm object holds the settings
 * and creates encryptor or decryptor transforms. Each transform expands the key once into its own
 * P-array and four S-boxes through BlowfishCore.ExpandKey, then runs every 8-byte block through
 * BlowfishCore. Mode and padding are enum values copied into each transform when it is created.
 */
using System;
using System.Windows.Forms;
using System.Security.Cryptography;

namespace PaymentGateway
{
    internal class BlowfishAlgorithm : CipherAlgorithmBase
    {
        public BlowfishAlgorithm()
        {
            // Keys may be any bit length from 1 to 448, and blocks are fixed at 64 bits. The
            // defaults are a 128-bit key, CBC chaining and no padding.
            this.LegalKeySizesValue = new KeySizes[] { new KeySizes(1, 448, 1) };
            this.LegalBlockSizesValue = new KeySizes[] { new KeySizes(64, 64, 0) };
            BlockSizeValue = 64;
            FeedbackSizeValue = 64;
            KeySizeValue = 128;
            ModeValue = CipherMode.CBC;
            PaddingValue = PaddingMode.None;
        }

        // Public Methods

        public override ICryptoTransform CreateDecryptor(byte[] key, byte[] iv)
        {
            return new BlowfishDecryptor(key, iv, ModeValue, PaddingValue);
        }

        public override ICryptoTransform CreateEncryptor(byte[] key, byte[] iv)
        {
            return new BlowfishEncryptor(key, iv, ModeValue, PaddingValue);
        }

        public override void GenerateKey()
        {
            // KeySizeValue is in bits, so the default 128 gives a 16-byte random key.
            this.SetKey(AlgorithmHelper.CreateRandomBytes(KeySizeValue / 8));
        }

        public override void GenerateIV()
        {
            // The IV length follows the 64-bit feedback size: 64 / 8 = 8 bytes, one Blowfish
            // block.
            SetIV(AlgorithmHelper.CreateRandomBytes(FeedbackSizeValue / 8));
        }

        public override void SetKey(byte[] key)
        {
            base.SetKey(key);
        }
    }

    internal sealed class BlowfishEncryptor : BlockCipherEncryptor
    {
        /// <summary>
        /// Holds the 18 round subkeys and the four 256-entry S-boxes, all filled from the key in
        /// the constructor and passed to every block operation.
        /// </summary>
        private UInt32[] pArray = new UInt32[18];
        private UInt32[] sBox0 = new UInt32[256];
        private UInt32[] sBox1 = new UInt32[256];
        private UInt32[] sBox2 = new UInt32[256];
        private UInt32[] sBox3 = new UInt32[256];

        /// <summary>
        /// Block size and feedback size given to the base are both 8 bytes. The key is expanded
        /// once here, so each block costs only the rounds.
        /// </summary>
        internal BlowfishEncryptor(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding)
            : base(iv, 8, 8, mode, padding)
        {
            BlowfishCore.ExpandKey(key, this.pArray, this.sBox0, this.sBox1, this.sBox2, this.sBox3);
            canTransformMultipleBlocks = true;
            canReuseTransform = true;
        }

        // Symmetric algorithm encryption transform

        protected override void ProcessBlock()
        {
            // The 8-byte block buffer is transformed in place. Chaining for the chosen mode
            // follows the mode given to the base constructor.
            BlowfishCore.EncryptBlock(this.block, this.pArray, this.sBox0, this.sBox1, this.sBox2, this.sBox3);
        }
    }

    internal sealed class BlowfishDecryptor : BlockCipherDecryptor
    {
        private UInt32[] pArray = new UInt32[18];
        private UInt32[] sBox0 = new UInt32[256];
        private UInt32[] sBox1 = new UInt32[256];
        private UInt32[] sBox2 = new UInt32[256];
        private UInt32[] sBox3 = new UInt32[256];

        internal BlowfishDecryptor(byte[] key, byte[] iv, CipherMode mode, PaddingMode padding)
            : base(iv, 8, 8, mode, padding)
        {
            // Builds the tables from the key exactly as the encryptor does, so an encryptor and a
            // decryptor made from one key agree.
            BlowfishCore.ExpandKey(key, this.pArray, this.sBox0, this.sBox1, this.sBox2, this.sBox3);
            canTransformMultipleBlocks = true;
            canReuseTransform = true;
        }

        // Symmetric algorithm decryption transform

        protected override void ProcessBlock()
        {
            // In CFB and OFB the block cipher only creates keystream, so decryption also runs the
            // forward function BlowfishCore.F. Only the other modes use the inverse BlowfishCore.e.
            if (!(mode != CipherMode.CFB && mode != CipherMode.OFB))
            {
                BlowfishCore.EncryptBlock(this.block, this.pArray, this.sBox0, this.sBox1, this.sBox2, this.sBox3);
            }
            else
            {
                BlowfishCore.DecryptBlock(this.block, this.pArray, this.sBox0, this.sBox1, this.sBox2, this.sBox3);
            }
        }
    }
}
