/*
 * Undoes the chaining and padding that wrap the subclass's ProcessBlock, which works in place on
 * the block field. TransformBlock decrypts whole blocks. When the padding has to be stripped, it
 * keeps the last whole block of each call in heldBack. TransformFinalBlock then joins that block
 * with the final bytes, decrypts them, and checks and removes the padding. The chaining state
 * lives in register and every block updates it, so calls must arrive in stream order. When
 * canReuseTransform is set, the final call resets register to the initial vector.
 */
using System;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Decrypting transform of the engine's block ciphers (see BlockCipherEncryptor): ProcessBlock decrypts block in
  /// place, except in CFB and OFB, where the block cipher makes key stream and so runs forward.
  /// With padding, the last block is held back until TransformFinalBlock removes the padding.
  /// </summary>
  internal abstract class BlockCipherDecryptor : ICryptoTransform {
    protected byte[] block;
    protected CipherMode mode;
    protected PaddingMode padding;
    protected bool canTransformMultipleBlocks = true;
    protected bool canReuseTransform = true;
    protected bool streamMode = false;
    protected int blockSize;
    protected byte[] register;
    private readonly byte[] initialVector;
    private byte[] heldBack = null;

    protected BlockCipherDecryptor(byte[] iv, int inputBlockSize, int outputBlockSize, CipherMode mode, PaddingMode paddingMode) {
      blockSize = inputBlockSize;
      this.mode = mode;
      padding = paddingMode;
      initialVector = new byte[blockSize];
      // A null iv leaves the vector zero-filled. A longer one is cut to blockSize, and a shorter
      // one is zero-padded at the end.
      if (iv != null) Array.Copy(iv, initialVector, Math.Min(iv.Length, blockSize));
      register = (byte[])initialVector.Clone();
    }

    protected abstract void ProcessBlock();

    public int InputBlockSize { get { return blockSize; } }
    public int OutputBlockSize { get { return blockSize; } }
    public bool CanTransformMultipleBlocks { get { return canTransformMultipleBlocks; } }
    public bool CanReuseTransform { get { return canReuseTransform; } }

    private void DecryptBlock(byte[] input, int offset, byte[] output, int outputOffset) {
      switch (mode) {
        case CipherMode.ECB:
          this.block = BufferUtil.CopyRange(input, offset, blockSize);
          ProcessBlock();
                    Array.Copy(this.block, 0, output, outputOffset, blockSize);
          break;
        case CipherMode.CFB:
        case CipherMode.OFB:
          byte[] cipherText = BufferUtil.CopyRange(input, offset, blockSize);
          // Both feedback modes pass a copy of register through ProcessBlock and XOR the result
          // with the ciphertext. OFB then feeds back the cipher output, and CFB feeds back the
          // ciphertext.
          this.block = (byte[])register.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(cipherText[k] ^ this.block[k]);
                    register = mode == CipherMode.OFB ? (byte[])this.block.Clone() : cipherText;
          break;
        default:
          // The ciphertext is saved before ProcessBlock overwrites block. After the result is
          // XORed with the previous register, that saved ciphertext becomes the next register.
          byte[] block = BufferUtil.CopyRange(input, offset, blockSize);
          this.block = (byte[])block.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(this.block[k] ^ register[k]);
          register = block;
          break;
      }
    }

    private int DecryptBlocks(byte[] input, int offset, int count, byte[] output, int outputOffset) {
      int done = 0;
      // Only whole blocks are decrypted, and the returned count excludes any trailing partial
      // block.
      while (done + blockSize <= count) {
        DecryptBlock(input, offset + done, output, outputOffset + done);
        done += blockSize;
      }
      return done;
    }

    public int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
      if (streamMode) {
        block = BufferUtil.CopyRange(inputBuffer, inputOffset, inputCount);
        ProcessBlock();
        Array.Copy(block, 0, outputBuffer, outputOffset, block.Length);
        return block.Length;
      }
      if (padding == PaddingMode.None || padding == PaddingMode.Zeros) {
        return DecryptBlocks(inputBuffer, inputOffset, inputCount, outputBuffer, outputOffset);
      }
      int written = 0;
      if (heldBack != null) {
        written += DecryptBlocks(heldBack, 0, blockSize, outputBuffer, outputOffset);
        heldBack = null;
      }
      // With blockSize 16 and inputCount 48, whole is 48, so bytes 32 to 47 are held back and only
      // 32 bytes are written. Output therefore lags input by one block.
      int whole = inputCount - inputCount % blockSize;
      if (whole == 0) return written;
      heldBack = BufferUtil.CopyRange(inputBuffer, inputOffset + whole - blockSize, blockSize);
      written += DecryptBlocks(inputBuffer, inputOffset, whole - blockSize, outputBuffer, outputOffset + written);
      return written;
    }

    public virtual byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
      if (streamMode) {
        byte[] result = new byte[inputCount];
        TransformBlock(inputBuffer, inputOffset, inputCount, result, 0);
        return result;
      }
      byte[] data = BufferUtil.CopyRange(inputBuffer, inputOffset, inputCount);
      if (heldBack != null) {
        byte[] joined = new byte[heldBack.Length + data.Length];
        heldBack.CopyTo(joined, 0);
        data.CopyTo(joined, heldBack.Length);
        data = joined;
        heldBack = null;
      }
      // The held-back block plus the final bytes must make up whole blocks.
      if (data.Length % blockSize != 0) throw new CryptographicException("Length of the data to decrypt is invalid.");
      byte[] output = new byte[data.Length];
      DecryptBlocks(data, 0, data.Length, output, 0);
      if (canReuseTransform) register = (byte[])initialVector.Clone();
      if (padding == PaddingMode.None || padding == PaddingMode.Zeros || output.Length == 0) return output;
      // The last byte gives the pad length: a value of 3 with blockSize 8 removes three bytes. For
      // ANSIX923 and ISO10126 only its range is checked, not the other pad bytes.
      int padLength = output[output.Length - 1];
      if (padLength < 1 || padLength > blockSize) throw new CryptographicException("Padding is invalid and cannot be removed.");
      if (padding == PaddingMode.PKCS7) {
        for (int k = output.Length - padLength; k < output.Length; k++) {
          if (output[k] != padLength) throw new CryptographicException("Padding is invalid and cannot be removed.");
        }
      }
      return BufferUtil.CopyRange(output, 0, output.Length - padLength);
    }

    public void Dispose() {
    }
  }
}
