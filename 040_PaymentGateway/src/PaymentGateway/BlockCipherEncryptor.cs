using System;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Encrypting transform of the engine's block ciphers: the subclass's ProcessBlock encrypts
  /// the block in ei in place, and this class runs the chaining mode (ek: ECB, CBC, CFB, OFB)
  /// and the padding around it. With Y set the cipher is a stream mode of its own (GCM) and
  /// ProcessBlock takes the data as it comes.
  /// </summary>
  internal abstract class BlockCipherEncryptor : ICryptoTransform {
    protected byte[] ei;
    protected CipherMode ek;
    protected PaddingMode padding;
    protected bool B = true;
    protected bool ef = true;
    protected bool Y = false;
    protected int blockSize;
    protected byte[] register;
    private readonly byte[] initialVector;

    protected BlockCipherEncryptor(byte[] iv, int inputBlockSize, int outputBlockSize, CipherMode mode, PaddingMode paddingMode) {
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

    public int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
      if (Y) {
        ei = BufferUtil.E(inputBuffer, inputOffset, inputCount);
        ProcessBlock();
        Array.Copy(ei, 0, outputBuffer, outputOffset, ei.Length);
        return ei.Length;
      }
      int done = 0;
      while (done + blockSize <= inputCount) {
        EncryptBlock(inputBuffer, inputOffset + done, outputBuffer, outputOffset + done);
        done += blockSize;
      }
      return done;
    }

    private void EncryptBlock(byte[] input, int offset, byte[] output, int outputOffset) {
      switch (ek) {
        case CipherMode.ECB:
          ei = BufferUtil.E(input, offset, blockSize);
          ProcessBlock();
          Array.Copy(ei, 0, output, outputOffset, blockSize);
          break;
        case CipherMode.CFB:
        case CipherMode.OFB:
          ei = (byte[])register.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(input[offset + k] ^ ei[k]);
          register = ek == CipherMode.OFB ? (byte[])ei.Clone() : BufferUtil.E(output, outputOffset, blockSize);
          break;
        default:
          ei = new byte[blockSize];
          for (int k = 0; k < blockSize; k++) ei[k] = (byte)(input[offset + k] ^ register[k]);
          ProcessBlock();
          Array.Copy(ei, 0, output, outputOffset, blockSize);
          register = (byte[])ei.Clone();
          break;
      }
    }

    public virtual byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
      if (Y) {
        byte[] result = new byte[inputCount];
        TransformBlock(inputBuffer, inputOffset, inputCount, result, 0);
        return result;
      }
      int padLength = blockSize - inputCount % blockSize;
      byte[] data;
      if (padding == PaddingMode.None || (padding == PaddingMode.Zeros && inputCount % blockSize == 0)) {
        if (inputCount % blockSize != 0) throw new CryptographicException("Length of the data to encrypt is invalid.");
        data = BufferUtil.E(inputBuffer, inputOffset, inputCount);
      } else {
        data = new byte[inputCount + padLength];
        Array.Copy(inputBuffer, inputOffset, data, 0, inputCount);
        for (int k = inputCount; k < data.Length; k++) {
          if (padding == PaddingMode.PKCS7) data[k] = (byte)padLength;
          else if (padding == PaddingMode.ISO10126 && k < data.Length - 1) data[k] = AlgorithmHelper.i(1)[0];
          else if (padding == PaddingMode.ANSIX923 || padding == PaddingMode.ISO10126) data[k] = k == data.Length - 1 ? (byte)padLength : (byte)0;
        }
      }
      byte[] output = new byte[data.Length];
      TransformBlock(data, 0, data.Length, output, 0);
      if (ef) register = (byte[])initialVector.Clone();
      return output;
    }

    public void Dispose() {
    }
  }
}
