/*
 * Static helpers that fill or append to a TextBuffer from random bytes, strings or byte ranges
 * through BufferUtil, plus ASCII character checks and a check that a path exists.
 */
using System;

namespace PaymentGateway
{
	internal sealed class CodecUtil
	{
		public static void FillRandom(TextBuffer buffer, int length)
		{        
			buffer.SetDefaultEncodingBytes(AlgorithmHelper.CreateRandomBytes(length));
		}
		/// <summary>
		/// Returns whether TempFile reports the path as existing; no digits are checked.
		/// </summary>
		public static bool IsValidCardNumber(string path)
		{
			return new TempFile(path).Exists();
		}
		public static void EncodeToBuffer(byte[] data, int length, TextBuffer buffer)
		{   
			buffer.Append(BufferUtil.GetString(BufferUtil.Encode(8, data, 0, length)));
		}
		/// <summary>
		/// Only ASCII letters and digits count, so accented or other Unicode letters return false.
		/// </summary>
		public static bool IsAlphanumeric(char c)
		{
			if(c >= 'a' && c <= 'z')
				return true;
			if(c >= 'A' && c <= 'Z')
				return true;
			if(c >= '0' && c <= '9')
				return true;
			return false;
		}
		public static void SetBufferFromString(string text, TextBuffer buffer)
		{       
			buffer.SetDefaultEncodingBytes(BufferUtil.Transform(8, BufferUtil.ToBytes(text)));
		}

		/// <summary>
		/// Empty input returns true because the loop never runs, and a null string throws
		/// NullReferenceException at text.Length.
		/// </summary>
		public static bool IsHexString(String text)
		{
			bool valid;
			for (int i=0; i<text.Length; i++ )
			{
				char c=text[i];
				if ((c >= 'a' && c <= 'f') || (c >= 'A' && c <= 'F') || (c >= '0' && c <= '9'))
					valid=true;
				else
					valid = false;
				if (!valid)
					return false;
			}
			return true;
		}

		public static void SetBufferFromBytes(byte[] data, int offset, int length, TextBuffer buffer)
		{	
			buffer.SetDefaultEncodingBytes(BufferUtil.Encode(8, data, offset, length));
		}
	}
}
