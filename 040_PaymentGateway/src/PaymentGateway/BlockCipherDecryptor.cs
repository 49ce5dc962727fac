using System;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Decrypting transform of the engine's block ciphers (see BlockCipherEncryptor): ProcessBlock decrypts ei in
  /// place, except in CFB and OFB, where the block cipher makes key stream and so runs forward.
  /// With padding, the last block is held back until TransformFinalBlock removes the padding.
  /// </summary>
  internal abstract class BlockCipherDecryptor : ICryptoTransform {
    protected byte[] ei;
    protected CipherMode ek;
    protected PaddingMode padding;
    protected bool B = true;
    protected bool ef = true;
    protected bool Y = false;
    protected int blockSize;
    protected byte[] register;
    private readonly byte[] initialVector;
    private byte[] heldBack = null;

    protected BlockCipherDecryptor(byte[] iv, int inputBlockSize, int outputBlockSize, CipherMode mode, PaddingMode paddingMode) {
      blockSize = inputBlockSize;
      ek = mode;
      padding = paddingMode;
      initialVector = new byte[blockSize];
      if (iv != null) Array.Copy(iv, initialVector, Math.Min(iv.Length, blockSize));
      register = (byte[])initialVector.Clone();
    }

    protected abstract void ProcessBlock();

    public int InputBlockSize { get { return blockSize; } }
    public int OutputBlockSize { get { return blockSize; } }
    public bool CanTransformMultipleBlocks { get { return B; } }
    public bool CanReuseTransform { get { return ef; } }

    private void DecryptBlock(byte[] input, int offset, byte[] output, int outputOffset) {
      switch (ek) {
        case CipherMode.ECB:
          ei = BufferUtil.E(input, offset, blockSize);
          ProcessBlock();
          Array.Copy(ei, 0, output, outputOffset, blockSize);
          break;
        case CipherMode.CFB:
        case CipherMode.OFB:
          byte[] cipherText = BufferUtil.E(input, offset, blockSize);
          ei = (byte[])register.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(cipherText[k] ^ ei[k]);
          register = ek == CipherMode.OFB ? (byte[])ei.Clone() : cipherText;
          break;
        default:
          byte[] block = BufferUtil.E(input, offset, blockSize);
          ei = (byte[])block.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(ei[k] ^ register[k]);
          register = block;
          break;
      }
    }

    private int DecryptBlocks(byte[] input, int offset, int count, byte[] output, int outputOffset) {
      int done = 0;
      while (done + blockSize <= count) {
        DecryptBlock(input, offset + done, output, outputOffset + done);
        done += blockSize;
      }
      return done;
    }

    public int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
      if (Y) {
        ei = BufferUtil.E(inputBuffer, inputOffset, inputCount);
        ProcessBlock();
        Array.Copy(ei, 0, outputBuffer, outputOffset, ei.Length);
        return ei.Length;
      }
      if (padding == PaddingMode.None || padding == PaddingMode.Zeros) {
        return DecryptBlocks(inputBuffer, inputOffset, inputCount, outputBuffer, outputOffset);
      }
      int written = 0;
      if (heldBack != null) {
        written += DecryptBlocks(heldBack, 0, blockSize, outputBuffer, outputOffset);
        heldBack = null;
      }
      int whole = inputCount - inputCount % blockSize;
      if (whole == 0) return written;
      heldBack = BufferUtil.E(inputBuffer, inputOffset + whole - blockSize, blockSize);
      written += DecryptBlocks(inputBuffer, inputOffset, whole - blockSize, outputBuffer, outputOffset + written);
      return written;
    }

    public virtual byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
      if (Y) {
        byte[] result = new byte[inputCount];
        TransformBlock(inputBuffer, inputOffset, inputCount, result, 0);
        return result;
      }
      byte[] data = BufferUtil.E(inputBuffer, inputOffset, inputCount);
      if (heldBack != null) {
        byte[] joined = new byte[heldBack.Length + data.Length];
        heldBack.CopyTo(joined, 0);
        data.CopyTo(joined, heldBack.Length);
        data = joined;
        heldBack = null;
      }
      if (data.Length % blockSize != 0) throw new CryptographicException("Length of the data to decrypt is invalid.");
      byte[] output = new byte[data.Length];
      DecryptBlocks(data, 0, data.Length, output, 0);
      if (ef) register = (byte[])initialVector.Clone();
      if (padding == PaddingMode.None || padding == PaddingMode.Zeros || output.Length == 0) return output;
      int padLength = output[output.Length - 1];
      if (padLength < 1 || padLength > blockSize) throw new CryptographicException("Padding is invalid and cannot be removed.");
      if (padding == PaddingMode.PKCS7) {
        for (int k = output.Length - padLength; k < output.Length; k++) {
          if (output[k] != padLength) throw new CryptographicException("Padding is invalid and cannot be removed.");
        }
      }
      return BufferUtil.E(output, 0, output.Length - padLength);
    }

    public void Dispose() {
    }
  }
}
