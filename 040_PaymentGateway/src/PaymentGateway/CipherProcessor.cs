/*
 * Encrypts or decrypts with a chosen symmetric cipher. Input comes from a file, a stream the
 * caller set, or inputData. Output goes to a file, a caller stream, or a memory buffer whose bytes
 * land in outputData. Encrypt and Decrypt open the streams and push 256 KiB reads through
 * TransformChunk. One final call follows, and streams close in every case. TransformChunk tracks a
 * state (0 unprepared, 1 reading an IV, 2 encrypting, 3 decrypting) and calls PrepareTransform on
 * the first chunk. That call applies mode, padding, block size, key, IV and GCM settings. Key, IV
 * and padding changes reset the state, so the next chunk prepares afresh.
 */
using System;
using System.Text;
using System.IO;
using System.Security.Cryptography;

namespace PaymentGateway
{
	internal class CipherProcessor: ChannelState
	{
		/// <summary>
		/// InitializeAlgorithm, SetAlgorithmVariant and, for AES in mode 6, PrepareTransform can
		/// replace this instance. PrepareTransform therefore reapplies mode, padding and block size
		/// every time.
		/// </summary>
		protected internal System.Security.Cryptography.SymmetricAlgorithm Algorithm;
		/// <summary>
		/// DerivedIv holds the IV given to SetIv, or the one read from the start of the input when
		/// IncludeIV is on during decryption. Iv is what PrepareTransform applies to the algorithm.
		/// </summary>
		protected internal TextBuffer DerivedIv       = new TextBuffer();
		protected internal TextBuffer Iv       = new TextBuffer();

		private int algorithmId;
		private int paddingMode;
		private int cipherMode;		
		private System.Security.Cryptography.ICryptoTransform transform;
		private int state;		
		private long totalBytes;
		private long processedBytes; 		
		private bool overwrite;
		private bool useHex;
		private int teaRounds;
		private int xteaAlgorithm;
		/// <summary>
		/// Measured in bits. ResetState sets 96, which TransformChunk turns into a 12-byte tag.
		/// </summary>
		private int authTagLength;
		/// <summary>
		/// 0 keeps the algorithm's default block size. Any other value is applied by
		/// PrepareTransform, not by the BlockSize setting itself.
		/// </summary>
		private int blockSizeSetting;
		private bool includeIv;
		private bool includeAuthTag;
		/// <summary>
		/// -1 selects the default iteration count in PrepareTransform: 10, or 10000 for HMAC names.
		/// </summary>
		private int passwordIterations;

		private TextBuffer key       = new TextBuffer();
		private TextBuffer inputData       = new TextBuffer();
		private TextBuffer outputData       = new TextBuffer();
		private TextBuffer inputFile       = new TextBuffer();
		private TextBuffer outputFile       = new TextBuffer();
		private TextBuffer keyPassword       = new TextBuffer();
		private StreamBuffer inputStream  = null;
		private StreamBuffer outputStream = null;
		private FieldBag outputBuffer       = new FieldBag();
		private FieldBag pendingBuffer       = new FieldBag();
		private int algorithmVariant = 0;
		private TextBuffer additionalAuthData       = new TextBuffer();
		private TextBuffer authTag       = new TextBuffer();

		private IProgressEvents events = null;
		private bool closeInput = false;
		private bool closeOutput = false;
		private bool closeInputAfterProcessing = true;
		private bool closeOutputAfterProcessing = true;
		private TextBuffer keyPasswordAlgorithm = new TextBuffer();
		private TextBuffer keyPasswordSalt = new TextBuffer();

		/// <summary>
		/// Progress and errors reach the owner only if it implements IProgressEvents, and parent
		/// becomes the sync root. The cipher is created before ResetState, which then puts
		/// algorithmVariant and the other defaults in place.
		/// </summary>
		public CipherProcessor(object owner, object parent, int algorithm): base(parent)
		{
			if (owner is IProgressEvents)
				events = (IProgressEvents)owner;

			algorithmId  = algorithm;
			includeIv = false;
			includeAuthTag = false;
			blockSizeSetting = 0;

			SetKeyPasswordAlgorithm("MD5");

			InitializeAlgorithm();
			this.ResetState();
			SetPadding(0);				//PaddingMode = 0 - PKCS7
		}
		public void SetIv(byte[] value)
		{
			// Resetting the state makes the next chunk build a new transform with this IV instead
			// of going on with the prepared one.
			ResetTransformState();
			DerivedIv.SetUtf8Bytes(value);
		}       
		public void SetKey(byte[] value)
		{
			ResetTransformState();
			this.key.SetUtf8Bytes(value);
		}                
		public int GetCipherMode()
		{
			return this.cipherMode;
		}		
		public void SetCipherMode(int value)
		{
			this.cipherMode = value;
		}
		public int GetPadding()
		{
			return paddingMode;
		}
		public void SetPadding(int value)
		{
			paddingMode = value;
		}
		public int GetBlockSize()
		{
			return AlgorithmHelper.GetBlockSize(Algorithm);
		}
		/// <summary>
		/// The size is in bits. The stored IVs are cut to size/8 bytes (128 bits gives 16), and the
		/// feedback size follows the block size.
		/// </summary>
		public void SetBlockSize(int size)
		{
			try
			{
				Algorithm.BlockSize = size;
			} 
			catch(System.Security.Cryptography.CryptographicException)
			{
				blockSizeSetting = 0;  //Reset back to default.
				throw new CodedException(107, "Block size is not valid for this algorithm.");
			}
			DerivedIv.Truncate(size / 8);
			Iv.Truncate(size / 8);

			SetFeedbackSize(size);
		}                  
		public void SetFeedbackSize(int size)
		{
			Algorithm.FeedbackSize = size;
		} 	
		public int GetKeySize()
		{
			try
			{
				return AlgorithmHelper.GetKeySize(Algorithm);
			}
			catch(System.Security.Cryptography.CryptographicException)
			{
				throw new CodedException(108, "Key size is not valid for this algorithm.");
			}
		}	                
		public void SetKeySize(int size)
		{
			try
			{
				AlgorithmHelper.SetKeySize(Algorithm, size);
			}
			catch(System.Security.Cryptography.CryptographicException)
			{
				throw new CodedException(108, "Key size is not valid for this algorithm.");
			}
		}					
		public void SetKeyMaterial(byte[] value)
		{
			ResetTransformState();
			inputData.SetUtf8Bytes(value);
		}	
		public byte[] GetAuthTag()
		{
			return outputData.GetText();
		}
		public bool GetIncludeIv()
		{
			return includeIv;
		}
		public void SetIncludeIv(bool value)
		{
			includeIv = value;
		}
		public bool GetIncludeAuthTag()
		{
			return includeAuthTag;
		}
		public void SetIncludeAuthTag(bool value)
		{
			includeAuthTag = value;
		}
		/// <summary>
		/// Variants 0, 1 and 2 replace Algorithm with XXTEA, XTEA and TEA. Any other value is
		/// stored but leaves Algorithm as it was.
		/// </summary>
		public void SetAlgorithmVariant(int variant)
		{
			algorithmVariant = variant;

			try
			{
				if(algorithmVariant == 0)
				{
					Algorithm = AlgorithmHelper.CreateCipher("xxtea");
				}
				else if(algorithmVariant == 1)
				{
					Algorithm = AlgorithmHelper.CreateCipher("xtea");
				}
				else if(algorithmVariant == 2)
				{
					Algorithm = AlgorithmHelper.CreateCipher("tea");
				}
			}
			catch(System.Security.Cryptography.CryptographicException ex)
			{
				throw new CodedException(101,ex.Message);
			}

		}
		public void SetTeaRounds(int rounds)
		{
			// Only TEA (2) and XTEA (1) receive the rounds. For XXTEA (0) the value is only
			// stored.
			teaRounds = rounds;
			if(algorithmVariant == 2)
			{
				((ITeaRounds)Algorithm).E(teaRounds);
			}
			else if(algorithmVariant == 1)
			{
				((IXteaConfigurable)Algorithm).E(teaRounds);
			}
		}
		public void SetKeyPasswordAlgorithm(string name)
		{
			keyPasswordAlgorithm.Set(name);
		}
		public void Encrypt()
		{
			Process(true);
		}
		public void Decrypt()
		{
			Process(false);
		}
		/// <summary>
		/// Names match without regard to case. Queries return the value as text, and writes return
		/// "". Unhandled names go to the base, which throws 593. So do BlockSize and IncludeIV when
		/// the algorithm is RC4 (id 6).
		/// </summary>
		protected internal override string ResolveField(IParameterSource setting)
		{
			if(setting.HasName("CloseInputStreamAfterProcessing")) 
			{
				if(setting.IsQuery())
					return ""+closeInputAfterProcessing;
				closeInputAfterProcessing = setting.GetBool();
			} 
			else if(setting.HasName("CloseOutputStreamAfterProcessing")) 
			{
				if(setting.IsQuery())
					return ""+closeOutputAfterProcessing;
				closeOutputAfterProcessing = setting.GetBool();
			} 
			else if(setting.HasName("BlockSize") && algorithmId != 6) 
			{
				if(setting.IsQuery())
					return ""+GetBlockSize();
				// Stored only, so a block size the algorithm rejects fails at the next Encrypt or
				// Decrypt.
				blockSizeSetting = setting.GetInt();
			} 
			else if(setting.HasName("KeySize")) 
			{
				if(setting.IsQuery())
					return ""+this.GetKeySize();
				SetKeySize(setting.GetInt());
			} 
			else if(setting.HasName("IncludeIV") && algorithmId != 6) 
			{
				if(setting.IsQuery())
					return ""+GetIncludeIv();
				this.SetIncludeIv(setting.GetBool());
			} 
			else if(setting.HasName("IncludeAuthTag")) 
			{
				if(setting.IsQuery())
					return ""+this.GetIncludeAuthTag();
				SetIncludeAuthTag(setting.GetBool());
			}
			else if(setting.HasName("TeaRounds")) 
			{
				if(setting.IsQuery())
					return ""+teaRounds;
				SetTeaRounds(setting.GetInt());
			}	
			else if(setting.HasName("XTEAAlgorithm")) 
			{
				if(setting.IsQuery())
					return ""+xteaAlgorithm;
				xteaAlgorithm = setting.GetInt();
			}			
			else if(setting.HasName("KeyPasswordAlgorithm")) 
			{
				if(setting.IsQuery())
					return ""+keyPasswordAlgorithm.GetText();
				SetKeyPasswordAlgorithm(setting.GetValue());
			}			
			else if(setting.HasName("UseFIPSCompliantAPI")) 
			{
				if(setting.IsQuery())
					return base.ResolveField(setting);
				if(ChannelState.useFipsCompliantApi != setting.GetBool())
				{
					base.ResolveField(setting);

					InitializeAlgorithm();
				}
			}			
			else if(setting.HasName("CipherMode")) 
			{
				if(setting.IsQuery())
					return ""+GetCipherMode();
				SetCipherMode(setting.GetInt());
			}
			else if(setting.HasName("KeyPasswordSalt")) 
			{
				if(setting.IsQuery())
					return ""+keyPasswordSalt.GetText();
				keyPasswordSalt.Set(setting.GetValue());
			}
			else if(setting.HasName("DigestPasswordIterations")) 
			{
				if(setting.IsQuery())
					return ""+this.passwordIterations;
				this.passwordIterations = setting.GetInt();
			}
			else if(setting.HasName("AdditionalAuthData")) 
			{
				if(setting.IsQuery())
					return ""+additionalAuthData.GetText();
				additionalAuthData.Set(setting.GetValue());
			}
			else if(setting.HasName("AuthTag")) 
			{
				if(setting.IsQuery())
					return ""+this.authTag.GetText();
				this.authTag.Set(setting.GetValue());
			}
			else if(setting.HasName("AuthTagLength")) 
			{
				if(setting.IsQuery())
					return ""+this.authTagLength;
				this.authTagLength = setting.GetInt();
			}
			else 
			{
				return base.ResolveField(setting);
			}
			return "";
		}
		/// <summary>
		/// Clears every data, key, IV, password and GCM buffer. Restores PKCS7 padding (0), CBC
		/// (0), 64 TEA rounds, 96-bit tags and default iterations (-1).
		/// </summary>
		protected internal virtual void ResetState()
		{
			ResetTransformState();
			inputData.Clear();
			outputData.Clear();
			inputFile.Clear();
			outputFile.Clear();
			outputBuffer.Clear();
			pendingBuffer.Clear();
			key.Clear();
			DerivedIv.Clear();
			Iv.Clear();
			keyPassword.Clear();
			keyPasswordSalt.Clear();
			additionalAuthData.Clear();
			authTag.Clear();

			CloseStreams();

			totalBytes = 0;
			processedBytes = 0;
			this.authTagLength = 96;
			overwrite = false;
			useHex = false;
			paddingMode = 0;
			cipherMode = 0;
			xteaAlgorithm = 0;
			teaRounds = 64;
			algorithmVariant = 0;
			passwordIterations = -1;
		}
		/// <summary>
		/// Ids map to 0 AES, 1 Blowfish, 2 CAST5, 3 DES, 4 IDEA, 5 RC2, 6 RC4, 7 a TEA variant, 8
		/// 3DES and 9 Twofish. Other ids and cryptographic failures become code 101.
		/// </summary>
		protected internal virtual void InitializeAlgorithm()
		{
			try
			{
				switch(algorithmId)
				{
					case 0:
						Algorithm = AlgorithmHelper.CreateCipher("aes");
						break;
					case 3:
						Algorithm = AlgorithmHelper.CreateCipher("des");
						break;
					case 4:
						Algorithm = AlgorithmHelper.CreateCipher("idea");
						break;
					case 5:
						Algorithm = AlgorithmHelper.CreateCipher("rc2");
						break;
					case 6:
						Algorithm = AlgorithmHelper.CreateCipher("rc4");
						break;
					case 8:
						Algorithm = AlgorithmHelper.CreateCipher("3des");
						break;
					case 1:
						Algorithm = AlgorithmHelper.CreateCipher("blowfish");
						break;
					case 9:
						Algorithm = AlgorithmHelper.CreateCipher("twofish");
						break;
					case 2:
						Algorithm = AlgorithmHelper.CreateCipher("cast5");
						break;
					case 7:
					{
						if(algorithmVariant == 0 || algorithmVariant == 1 || algorithmVariant == 2)
						{
							SetAlgorithmVariant(algorithmVariant);
						}
						else
							throw new CodedException(101, "Unsupported algorithm");
						break;
					}
					default: 
						throw new CodedException(101, "Unsupported algorithm");
				}
			} 
			catch(System.Security.Cryptography.CryptographicException ex)
			{
				throw new CodedException(101,ex.Message);
			}
		}				
		/// <summary>
		/// Only the TEA family (id 7) is checked. XXTEA with blocks over 2048 bits rejects padding
		/// 0, 3 and 4. The rounds are reapplied because Algorithm may have been recreated since
		/// they were set.
		/// </summary>
		protected internal virtual void ValidateAlgorithm(bool encrypt)
		{
			if(algorithmId == 7)
			{
				if(algorithmVariant == 0)
				{
					if(GetBlockSize() > 2048 && (GetPadding() == 0 || GetPadding() == 3 || GetPadding() == 4))
					{
						throw new CodedException(119, "Invalid PaddingMode.");
					}
				}
				SetTeaRounds(teaRounds);
				if(algorithmVariant == 1)
				{
					((IXteaConfigurable)Algorithm).l(xteaAlgorithm);
				}
			}
		}
		/// <summary>
		/// A stream the caller set is used as is and closed afterwards only if the matching
		/// AfterProcessing setting is on. Otherwise a file is opened when a name is set, or
		/// inputData and a memory buffer are used, and these are closed afterwards.
		/// </summary>
		void OpenStreams()
		{
			totalBytes = processedBytes = 0;
			if(outputStream == null && outputFile.GetLength() > 0 && !overwrite && CodecUtil.IsValidCardNumber(outputFile.GetText()))
				throw new CodedException(111, "OutputFile already exists and Overwrite is False.");

			closeInput = closeOutput = false;
			if(inputStream == null) 
			{
				closeInput = true;
				if(inputFile.GetLength() > 0) 
				{
					try
					{
						inputStream = new FileByteStream(inputFile.GetText());
					}
					catch(System.IO.FileNotFoundException ex)
					{
						throw new CodedException(305, "An I/O exception has occurred: "+CodedException.GetMessage(ex));
					}
				} 
				else 
				{
					inputStream = new ByteArrayStream(inputData.GetText());
				}
			} 
			else 
			{
				closeInput = closeInputAfterProcessing;
			}

			try
			{
				// -1 marks an unknown length, and UpdateProgress then reports no percentage.
				totalBytes = inputStream.RemainingLength();
			}
			catch(System.IO.IOException) //unknown
			{
				totalBytes = -1;
			}

			if(outputStream == null) 
			{
				closeOutput = true;
				if(outputFile.GetLength() > 0) 
				{
					try
					{
						outputStream = new FileWriteStream(outputFile.GetText());
					}
					catch(System.IO.FileNotFoundException ex)
					{
						throw new CodedException(306, "An I/O exception has occurred: "+CodedException.GetMessage(ex));
					}
				} 
				else 
				{
					outputStream = new MemoryBuffer();
				}
			} 
			else 
			{
				closeOutput = closeOutputAfterProcessing;
			}
		}
		void CloseStreams()
		{
			try 
			{
				if(closeInput && inputStream != null) 
				{
					inputStream.CloseStream();
					inputStream = null;
				}
				if(closeOutput && outputStream != null) 
				{
					// Memory output is copied into outputData before closing, so it stays
					// available once Process returns.
					if(outputStream is MemoryBuffer) 
					{
						outputData.SetUtf8Bytes(((MemoryBuffer) outputStream).GetBytes());
					}
					outputStream.CloseStream();
					outputStream = null;
				}
			} 
			catch(System.IO.IOException )
			{
				throw new CodedException(304, "Error writing data.");
			}
		}
		/// <summary>
		/// Order matters. Mode and padding go onto the algorithm after any GCM swap, and the block
		/// size is set before key and IV lengths are read from it.
		/// </summary>
		void PrepareTransform(bool encrypt)
		{
			ValidateAlgorithm(encrypt);
			// AES in mode 6 swaps in the authenticated cipher. If that creation throws, the
			// existing algorithm stays.
			if(this.cipherMode == 6 && algorithmId == 0)
			{
				try
				{
					Algorithm = IAuthenticatedCipher.CreateDefault();
				}
				catch(System.Security.Cryptography.CryptographicException )
				{
				}
			}

			ApplyCipherMode(this.cipherMode);
			ApplyPadding(paddingMode);
			if(blockSizeSetting > 0)
			{
				SetBlockSize(blockSizeSetting);
			}

			try
			{					
				int keyLength = this.GetKeySize() / 8;
				int blockLength = this.GetBlockSize() / 8;
				// GCM uses a 12-byte nonce. Other modes use one block, for example 16 bytes for
				// AES.
				int ivLength = this.cipherMode == 6 && algorithmId == 0 ? 12 : blockLength;

				if(keyPassword.GetLength() > 0)
				{
					byte[] derivedKey = new byte[keyLength];
					byte[] derivedIv = new byte[ivLength];
					ValidateKeyPasswordAlgorithm();
					TextBuffer hashName = new TextBuffer();
					hashName.Set(keyPasswordAlgorithm.GetText());
					hashName.Replace("-", "");
					hashName.Replace("_", "");
					hashName.MakeUpper();
					int iterations = 0;
					// With the default, "hmac-sha256" normalises to HMACSHA256 and gets 10000
					// iterations, while "MD5" gets 10.
					if(this.passwordIterations == -1)
					{
						iterations = 10;
						if(hashName.IndexOf("HMAC") >= 0)
						{
							iterations = 10000;
						}
					}
					else
					{
						iterations = this.passwordIterations;
					}

					TextBuffer salt = new TextBuffer();
					// A salt is used only when it has at least two characters and both leading
					// ones are alphanumeric. Otherwise no salt is passed.
					if(keyPasswordSalt.GetLength() >= 2 && CodecUtil.IsAlphanumeric(keyPasswordSalt.CharAt(0)) && CodecUtil.IsAlphanumeric(keyPasswordSalt.CharAt(1)))
					{
						salt.SetUtf8Bytes(BufferUtil.T(8, keyPasswordSalt.GetText()));
					}

					CipherParameters parameters = new CipherParameters();
					if(salt.GetLength() > 0)
					{
						parameters.T(salt.GetText());
					}
					parameters.E(hashName.GetText());
					parameters.U(keyPassword.GetText());
					parameters.g(iterations, derivedKey, derivedIv);
					DerivedIv.U(derivedIv, ivLength);
					key.U(derivedKey, keyLength);
				}
				
				if(key.GetLength() <= 0)
				{
					throw new CodedException(102, "No Key specified.");
				}

				Algorithm.Key = key.GetText();
				Iv.tA(DerivedIv);
				// RC4 (6) and ECB (1) take no IV. Elsewhere a missing IV fails decryption with 103
				// and is filled with ivLength random bytes for encryption.
				if( !(algorithmId == 6 || GetCipherMode() == 1) )
				{
					if(Iv.GetLength() <= 0)
					{
						if(!encrypt)
							throw new CodedException(103, "IV must be specified.");

						CodecUtil.FillRandom(Iv, ivLength);
					}
				}
				if(Iv.GetLength() > 0)
				{
					if(this.cipherMode == 6 && algorithmId == 0)
					{
						((IAuthenticatedCipher)Algorithm).SetIV(Iv.GetText());
					}
					else
					{
						Algorithm.IV = Iv.GetText();
					}
				}

				// AES-GCM
				if(this.cipherMode == 6 && algorithmId == 0)
				{
					TextBuffer buffer = new TextBuffer();
					if(additionalAuthData.GetLength() > 0)
					{
						// Additional data must be hex text, or code 127 results.
						if(!(CodecUtil.IsHexString(additionalAuthData.GetText())))
						{
							throw new CodedException(127, "AdditionalAuthData must be hex encoded.");
						}
						CodecUtil.SetBufferFromString(additionalAuthData.GetText(), buffer);
						((IAuthenticatedCipher)Algorithm).SetAssociatedData(buffer.GetText());
					}
					// Encryption sets the tag size from authTagLength in bits. Decryption needs
					// the expected tag from AuthTag, or from the input's end with IncludeAuthTag;
					// without either it fails with 126.
					if(encrypt)
					{
						if(authTagLength > 0)
						{
							try
							{
								((IAuthenticatedCipher)Algorithm).SetTagSize(authTagLength);
							}
							catch(System.Security.Cryptography.CryptographicException ex)
							{
								throw new CodedException(125, CodedException.GetMessage(ex));
							}
						}
					}
					else
					{
						if(this.authTag.GetLength() > 0)
						{
							buffer.Clear();
							CodecUtil.SetBufferFromString(this.authTag.GetText(), buffer);
							try
							{
								((IAuthenticatedCipher)Algorithm).SetExpectedTag(buffer.GetText());
							}
							catch(System.Security.Cryptography.CryptographicException ex)
							{
								throw new CodedException(125, CodedException.GetMessage(ex));
							}
						}
						else
							if(!includeAuthTag)
								throw new CodedException(126, "AuthTag must be specified.");
					}
				}

				if(this.cipherMode != 6 || algorithmId != 0)
				{
					if(encrypt)
					{
						transform = Algorithm.CreateEncryptor();
					}
					else
					{
						transform = Algorithm.CreateDecryptor();
					}
				}
				else
				{
					if(encrypt)
					{
						transform = ((IAuthenticatedCipher)Algorithm).CreateEncryptor();
					}
					else
					{
						transform = ((IAuthenticatedCipher)Algorithm).CreateDecryptor();
					}
				}


				// Mode 5 shares OFB with mode 2 in ApplyCipherMode, and this call on the transform
				// is what sets it apart.
				if(GetCipherMode() == 5 && transform is IRoundsConfigurable)
				{
					((IRoundsConfigurable)transform).l(8);
				}
			}
			catch(System.Security.Cryptography.CryptographicException ex)
			{
				throw new CodedException(ex);
			}
		}
		/// <summary>
		/// With final false, at least the last full block is held back, plus the tag for GCM
		/// decryption with an included tag. TransformFinalBlock can then handle padding and tag
		/// checking.
		/// </summary>
		byte[] TransformChunk(bool encrypt, byte[] data, int length, bool final)
		{						
			int blockLength;
			int ivLength;
			int offset = 0;
			int count = 0;
			int tagLength = this.authTagLength / 8;
			int written = 0;

			bool gcm = this.cipherMode == 6 && algorithmId == 0;

			outputBuffer.Clear();

			// Changing direction while a transform is prepared forces a new preparation.
			if((state == 2 || state == 3) && state != (encrypt ? 2 : 3))
			{
				state = 0;
			}
			if(!encrypt && state == 1)
			{
				state = 0;
			}
			
			blockLength = GetBlockSize() / 8;
			ivLength = gcm ? 12 : blockLength;

			if(state == 0 || state == 1)
			{
				// With IncludeIV on decryption, the leading bytes are consumed until DerivedIv
				// reaches ivLength, and the rest of the chunk continues as data. A chunk too short
				// for the IV yields no output.
				if(includeIv && !encrypt)
				{
					if(state == 0)
					{
						DerivedIv.Clear();
						state = 1;
					}
					offset = 0;
					while(DerivedIv.GetLength() < ivLength && offset < length)
					{
						DerivedIv.Q(data[offset++]);
					}
					if(DerivedIv.GetLength() < ivLength)
					{
						return ChannelState.EmptyBytes;
					}
					length -= offset;
					byte[] remaining = new byte[length];
					RuntimeHelper.CopyBytes(data, offset, remaining, 0, length);
					data = remaining;
				}

				PrepareTransform(encrypt);
				pendingBuffer.Clear();
				// With IncludeIV, encryption starts its output with the IV, which is the prefix
				// decryption consumes.
				if(includeIv && encrypt)
				{
					outputBuffer.SetBytes(Iv.GetText(), Iv.GetLength());
				}
				state = encrypt ? 2 : 3;
			}
			pendingBuffer.AppendBytes(data, length);
			if(gcm && !encrypt && includeAuthTag)
			{
				// With 16-byte blocks, 40 pending bytes give (40/16 - 1) * 16 = 16 transformed and
				// 24 kept. With a 12-byte included tag, 60 pending bytes give ((60 - 12)/16 - 1) *
				// 16 = 32.
				count = ((pendingBuffer.GetLength() - tagLength) / blockLength - 1) * blockLength;
			}
			else
			{
				count = (pendingBuffer.GetLength() / blockLength - 1) * blockLength;
			}

			if(count > 0) 
			{
				try
				{
					byte[] block = new byte[count];
					written = transform.TransformBlock(pendingBuffer.GetBytes(), 0, count, block, 0);
					outputBuffer.AppendBytes(block, written);
				}
				catch(System.Exception ex)
				{
					throw new CodedException(0, CodedException.GetMessage(ex));
				}

				pendingBuffer.RemoveLeadingBytes(count);
			}
			// The final call transforms all that remains. For GCM decryption with an included tag,
			// the last tagLength bytes go to the transform through SetInput and are left out of
			// the data. Fewer than tagLength bytes fail with 128.
			if(final) 
			{
				count = pendingBuffer.GetLength();
				if(gcm && !encrypt && includeAuthTag)
				{
					if(count < tagLength)
					{
						throw new CodedException(128, "No AuthTag found!");
					}

					count -= tagLength;
					((ISecureTransform)transform).SetInput(pendingBuffer.GetBytesFrom(count));
				}
				try
				{
					byte[] block = transform.TransformFinalBlock(pendingBuffer.GetBytes(), 0, count);
					outputBuffer.AppendBytes(block, block.Length);
				}
				catch(System.Exception ex)
				{
					int errorCode = CodedException.GetErrorCode(ex);
					// Error 2001 from the final block is reported as invalid cipher text (128),
					// and other codes pass through unchanged.
					if(errorCode == 2001)
					{
						throw new CodedException(128, "Invalid cipher text.");
					}
					else
						throw new CodedException(errorCode, CodedException.GetMessage(ex));
				}
				
				// Back to state 0, so the next operation prepares a new transform.
				ResetTransformState();
				// The GCM tag is appended to the output only with IncludeAuthTag, but is always
				// kept, encoded, in authTag for the AuthTag setting.
				if(gcm && encrypt)
				{

					authTag.Clear();
					byte[] tag = ((ISecureTransform)transform).GetOutput();
					if(includeAuthTag)
					{
						outputBuffer.AppendBytes(tag);
					}
					CodecUtil.EncodeToBuffer(tag, tag.Length, authTag);
				}
			}

			return outputBuffer.GetBytes();
		}
		/// <summary>
		/// Reads until the input returns 0 bytes, then makes one final TransformChunk call with no
		/// data. Streams close in finally, even after an error.
		/// </summary>
		void Process(bool encrypt)
		{
			byte[] buffer = new byte[262144];
			int count = 0;
			TextBuffer encoded = new TextBuffer();

			OpenStreams();
			try {
				do {
					count = inputStream.ReadInto(buffer);
					if(count > 0) 
					{
						// In hex mode, encryption writes hex-encoded output and decryption
						// converts its input before transforming it.
						if(useHex) 
						{
							encoded.Clear();
							if(encrypt) {
								byte[] result = this.TransformChunk(encrypt, buffer, count, false);
								CodecUtil.EncodeToBuffer(result, result.Length, encoded);
								outputStream.WriteRange(encoded.GetText(), 0, encoded.GetLength());
							} 
							else 
							{
								CodecUtil.SetBufferFromBytes(buffer, 0, count, encoded);
								outputStream.WriteBytes(this.TransformChunk(encrypt, encoded.GetText(), encoded.GetLength(), false));
							}
						} 
						else 
						{
							outputStream.WriteBytes(this.TransformChunk(encrypt, buffer, count, false));
						}
					}

					this.UpdateProgress(count);
				} while(count > 0);

				// A decryption that never reached state 3 saw no input, so empty InputData fails
				// with 112. RC4 is exempt.
				if(count <= 0 && !encrypt && state != 3 && algorithmId != 6)
				{
					throw new CodedException(112, "Input cannot be empty.");
				}

				buffer = this.TransformChunk(encrypt, ChannelState.EmptyBytes, 0, true);

				// Only encryption hex-encodes the final bytes. Decryption writes them raw.
				if(useHex && encrypt) {
					encoded.Clear();
					CodecUtil.EncodeToBuffer(buffer, buffer.Length, encoded);
				} 
				else 
				{
					encoded.SetUtf8Bytes(buffer);
				}
				outputStream.WriteRange(encoded.GetText(), 0, encoded.GetLength());
			} catch(System.IO.IOException ex) {
				throw new CodedException(104, "An I/O exception has occurred: "+CodedException.GetMessage(ex));
			} finally {
				CloseStreams();
			}
		}
		void ResetTransformState()
		{
			state = 0;
		}
		/// <summary>
		/// Padding codes are 0 PKCS7, 1 zeros, 2 none, 3 ANSI X9.23 and 4 ISO 10126.
		/// </summary>
		void ApplyPadding(int value)
		{	
			ResetTransformState();

			PaddingMode padding = (PaddingMode)(-1);
			if(value == 0)
			{
				padding = PaddingMode.PKCS7;
			}
			else if(value == 1)
			{
				padding = PaddingMode.Zeros;
			}
			else if(value == 2)
			{
				padding = PaddingMode.None;
			}
			else if(value == 3)
			{
				padding = PaddingMode.ANSIX923;
			}
			else if(value == 4)
			{
				padding = PaddingMode.ISO10126;
			}
			AlgorithmHelper.SetPadding(Algorithm, padding);
		}
		/// <summary>
		/// Mode codes are 0 CBC, 1 ECB, 2 and 5 OFB, 3 CFB and 4 CTS. Code 6 leaves the mode to the
		/// GCM cipher, and any other code fails with 101.
		/// </summary>
		void ApplyCipherMode(int value)
		{
			ResetTransformState();

			CipherMode mode = CipherMode.CBC;
			switch(value)
			{
				case 0:
					mode = CipherMode.CBC;
					break;
				case 1:
					mode = CipherMode.ECB;
					break;
				case 2:
				case 5:
					mode = CipherMode.OFB;
					break;
				case 3:
					mode = CipherMode.CFB;
					break;
				case 4:
					mode = CipherMode.CTS;
					break;
				case 6:
					return;
				default:
					throw new CodedException(101, "Invalid CipherMode.");
			}
			AlgorithmHelper.SetMode(Algorithm, mode);
		}
		/// <summary>
		/// The lowercased name must start with "hmac" and contain one of the listed digests, or be
		/// exactly sha1, md5 or md2. So "hmac-sha256" passes and "sha-1" is rejected.
		/// </summary>
		void ValidateKeyPasswordAlgorithm()
		{
			TextBuffer name = new TextBuffer();
			name.Set(keyPasswordAlgorithm.GetText());
			name.ToLowerCase();
			if(name.IndexOf("hmac") == 0)
			{
				if(name.IndexOf("ripemd160") >= 0 || name.IndexOf("sha1") >= 0 || name.IndexOf("md5") >= 0 || name.IndexOf("sha224") >= 0 || name.IndexOf("sha256") >= 0 || name.IndexOf("sha384") >= 0 || name.IndexOf("sha512") >= 0)
				{
					return;
				}
			}

			if(name.EqualsText("sha1") || name.EqualsText("md5") || name.EqualsText("md2"))
			{
				return;
			}
			
			throw new CodedException(101, "Invalid KeyPasswordAlgorithm.");
		}
		/// <summary>
		/// For example, 131072 of 262144 bytes gives 50. A zero or unknown (-1) total reports -1,
		/// and the percentage is capped at 100.
		/// </summary>
		public virtual void UpdateProgress(long count)
		{
			if(count <= 0) return;

			this.processedBytes += count;

			int percent = -1;
			if(totalBytes > 0)
			{
				percent = (int) ((this.processedBytes * 100) / totalBytes);
				if(percent > 100) percent = 100;
			}

			ReportProgress(this.processedBytes, percent);
		}
		/// <summary>
		/// Errors go to the owner's OnProgress handler. Without an IProgressEvents owner they are
		/// dropped.
		/// </summary>
		public override void FireError(int code, string description)
		{
			if(events != null)
			{
				events.OnProgress(code, description);
			}
		}
		public virtual void ReportProgress(long bytes, int percent)
		{
			if(events != null)
			{
				events.OnProgressAmount(bytes, percent);
			}
		}

	}

	/// <summary>
	/// Fixes the algorithm id at 0, which InitializeAlgorithm maps to AES.
	/// </summary>
	internal sealed class AesCipherProcessor: CipherProcessor
	{
		public AesCipherProcessor(object owner, object parent): base(owner, parent, 0)
		{
		}
	}
}
