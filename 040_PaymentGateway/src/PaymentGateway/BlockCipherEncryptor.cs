/*
 * Wraps the subclass's in-place ProcessBlock in ECB, chained or CFB/OFB feedback modes and adds
 * padding. TransformBlock encrypts every whole block and carries the chaining value in register
 * across calls. TransformFinalBlock pads the last bytes and runs them through TransformBlock so
 * the chain continues. It then resets register to the initial vector when the transform is
 * reusable. In streamMode both methods hand the data straight to ProcessBlock.
 */
using System;
using System.Security.Cryptography;

namespace PaymentGateway {
  /// <summary>
  /// Encrypting transform of the engine's block ciphers: the subclass's ProcessBlock encrypts
  /// the block in block in place, and this class runs the chaining mode (mode: ECB, CBC, CFB, OFB)
  /// and the padding around it. With streamMode set the cipher is a stream mode of its own (GCM) and
  /// ProcessBlock takes the data as it comes.
  /// </summary>
  internal abstract class BlockCipherEncryptor : ICryptoTransform {
    protected byte[] block;
    protected CipherMode mode;
    protected PaddingMode padding;
    protected bool canTransformMultipleBlocks = true;
    protected bool canReuseTransform = true;
    protected bool streamMode = false;
    protected int blockSize;
    protected byte[] register;
    private readonly byte[] initialVector;

    protected BlockCipherEncryptor(byte[] iv, int inputBlockSize, int outputBlockSize, CipherMode mode, PaddingMode paddingMode) {
      blockSize = inputBlockSize;
      this.mode = mode;
      padding = paddingMode;
      initialVector = new byte[blockSize];
      if (iv != null) Array.Copy(iv, initialVector, Math.Min(iv.Length, blockSize));
      register = (byte[])initialVector.Clone();
    }

    protected abstract void ProcessBlock();

    public int InputBlockSize { get { return blockSize; } }
    public int OutputBlockSize { get { return blockSize; } }
    public bool CanTransformMultipleBlocks { get { return canTransformMultipleBlocks; } }
    public bool CanReuseTransform { get { return canReuseTransform; } }

    public int TransformBlock(byte[] inputBuffer, int inputOffset, int inputCount, byte[] outputBuffer, int outputOffset) {
      if (streamMode) {
        block = BufferUtil.CopyRange(inputBuffer, inputOffset, inputCount);
        ProcessBlock();
        Array.Copy(block, 0, outputBuffer, outputOffset, block.Length);
        return block.Length;
      }
      int done = 0;
      // Bytes past the last whole block are neither encrypted nor counted in the return value, so
      // the caller passes that tail to TransformFinalBlock.
      while (done + blockSize <= inputCount) {
        EncryptBlock(inputBuffer, inputOffset + done, outputBuffer, outputOffset + done);
        done += blockSize;
      }
      return done;
    }

    private void EncryptBlock(byte[] input, int offset, byte[] output, int outputOffset) {
      switch (mode) {
        case CipherMode.ECB:
          block = BufferUtil.CopyRange(input, offset, blockSize);
          ProcessBlock();
          Array.Copy(block, 0, output, outputOffset, blockSize);
          break;
        case CipherMode.CFB:
        case CipherMode.OFB:
          // The feedback modes encrypt a copy of register and XOR it with the plaintext. The next
          // register is the cipher output for OFB and the new ciphertext for CFB.
          block = (byte[])register.Clone();
          ProcessBlock();
          for (int k = 0; k < blockSize; k++) output[outputOffset + k] = (byte)(input[offset + k] ^ block[k]);
          register = mode == CipherMode.OFB ? (byte[])block.Clone() : BufferUtil.CopyRange(output, outputOffset, blockSize);
          break;
        default:
          // Other modes XOR the plaintext with register first, then encrypt, and keep the
          // ciphertext as the next register.
          block = new byte[blockSize];
          for (int k = 0; k < blockSize; k++) block[k] = (byte)(input[offset + k] ^ register[k]);
          ProcessBlock();
          Array.Copy(block, 0, output, outputOffset, blockSize);
          register = (byte[])block.Clone();
          break;
      }
    }

    public virtual byte[] TransformFinalBlock(byte[] inputBuffer, int inputOffset, int inputCount) {
      if (streamMode) {
        byte[] result = new byte[inputCount];
        TransformBlock(inputBuffer, inputOffset, inputCount, result, 0);
        return result;
      }
      // padLength is always 1 to blockSize. With blockSize 16, 20 input bytes get 12 pad bytes for
      // 32 bytes out, and 32 input bytes get a full 16-byte pad block.
      int padLength = blockSize - inputCount % blockSize;
      byte[] data;
      // Zeros adds nothing to aligned input. Unaligned Zeros input takes the padded branch, where
      // the loop writes no byte and the new array's zeros fill the pad.
      if (padding == PaddingMode.None || (padding == PaddingMode.Zeros && inputCount % blockSize == 0)) {
        if (inputCount % blockSize != 0) throw new CryptographicException("Length of the data to encrypt is invalid.");
        data = BufferUtil.CopyRange(inputBuffer, inputOffset, inputCount);
      } else {
        data = new byte[inputCount + padLength];
        Array.Copy(inputBuffer, inputOffset, data, 0, inputCount);
        for (int k = inputCount; k < data.Length; k++) {
          if (padding == PaddingMode.PKCS7) data[k] = (byte)padLength;
          else if (padding == PaddingMode.ISO10126 && k < data.Length - 1) data[k] = AlgorithmHelper.CreateRandomBytes(1)[0];
          else if (padding == PaddingMode.ANSIX923 || padding == PaddingMode.ISO10126) data[k] = k == data.Length - 1 ? (byte)padLength : (byte)0;
        }
      }
      byte[] output = new byte[data.Length];
      TransformBlock(data, 0, data.Length, output, 0);
      if (canReuseTransform) register = (byte[])initialVector.Clone();
      return output;
    }

    public void Dispose() {
    }
  }
}
