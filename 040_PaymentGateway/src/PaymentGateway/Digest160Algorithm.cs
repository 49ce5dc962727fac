/*
 * Computes a 160-bit digest as a HashAlgorithm subclass, splitting input into 64-byte blocks.
 * HashCore collects bytes in a buffer and hands each full block, read as sixteen little-endian
 * words, to ProcessBlock. ProcessBlock runs two separate lines of 80 steps over the same block and
 * folds both into five chaining words. HashFinal pads the partial block with a marker bit and the
 * message length in bits, runs the last block or blocks, and writes the five words out as 20
 * bytes. Initialize resets all running state, and CloneState copies it so one running hash can be
 * branched.
 */
namespace PaymentGateway {
	using System;

/// <summary>
/// The running state is the byte count split over two fields, the partial block and the five
/// chaining words; HashCore, HashFinal and CloneState all read or write that same state.
/// </summary>
internal sealed class Digest160Algorithm : System.Security.Cryptography.HashAlgorithm {
		/// <summary>
		/// Counts how many times lengthLow has passed 4294967295 bytes, so the total byte count is
		/// lengthHigh * 2^32 + lengthLow.
		/// </summary>
		private int lengthHigh = 0;
		/// <summary>
		/// Byte count modulo 2^32; HashCore keeps it within 0 to 4294967295 by moving each overflow
		/// into lengthHigh.
		/// </summary>
		private long lengthLow = 0L;
		/// <summary>
		/// Number of bytes waiting in buffer; between HashCore calls it stays in 0 to 63, because a
		/// full buffer is processed at once.
		/// </summary>
		private int bufferOffset = 0;
		/// <summary>
		/// Holds one 64-byte block until it is full or until HashFinal pads it.
		/// </summary>
		private byte[] buffer = new byte[64];
		/// <summary>
		/// Five 32-bit chaining words that each block updates and HashFinal writes out as the
		/// digest.
		/// </summary>
		private uint[] state = new uint[5];

		/// <summary>
		/// Sets the digest size to 160 bits, so HashFinal allocates 160 / 8 = 20 bytes, then resets
		/// the state.
		/// </summary>
		public Digest160Algorithm() {
			this.HashSizeValue = 160;
			// Any exception from Initialize is discarded here, so construction itself does not
			// throw.
			try {
				this.Initialize();
			}
			catch (Exception) {
			}
		}

		/// <summary>
		/// Returns a new instance with the same byte count, buffer and chaining words, so the copy
		/// can be finalized while this one keeps hashing. The copy's constructor has already run
		/// Initialize; the copy loops below then overwrite what it set.
		/// </summary>
		public object CloneState() {
			Digest160Algorithm copy = new Digest160Algorithm();
			copy.lengthHigh = this.lengthHigh;
			copy.lengthLow = this.lengthLow;
			copy.bufferOffset = this.bufferOffset;

			int index;
			// Copies the whole 64-byte buffer, including bytes past bufferOffset, which later
			// writes overwrite before they are read.
			for (index = 0; index < this.buffer.Length; ++index) {
				copy.buffer[index] = this.buffer[index];
			}

			for (index = 0; index < this.state.Length; ++index) {
				copy.state[index] = this.state[index];
			}

			return copy;
		}

		/// <summary>
		/// Clears the byte count and buffer position and loads the fixed starting chaining words;
		/// old buffer bytes are left in place and are ignored because bufferOffset is zero.
		/// </summary>
		public override void Initialize() {
			this.bufferOffset = 0;
			this.lengthHigh = 0;
			this.lengthLow = 0L;
			this.state[0] = 1732584193U;
			this.state[1] = 4023233417U;
			this.state[2] = 2562383102U;
			this.state[3] = 271733878U;
			this.state[4] = 3285377520U;
		}

		/// <summary>
		/// Pads the last partial block and returns the 20-byte digest. The partial block length is
		/// taken from lengthLow &amp; 63 rather than bufferOffset; they agree because each full
		/// block is processed as soon as it fills.
		/// </summary>
		protected override byte[] HashFinal() {
			uint[] block = new uint[16];

			int index;
			// Packs the partial bytes into little-endian words, byte i going to word i / 4 at bit
			// 8 * (i % 4). For a 70-byte message, 70 & 63 = 6 bytes fill all of word 0 and the low
			// two bytes of word 1.
			for (index = 0; index < ((int)this.lengthLow & 63); ++index) {
				block[index >> 2] |= (this.buffer[index] & 255U) << 8 * (index & 3);
			}

			// Puts the marker bit, the top bit of the byte right after the data, in place. For 6
			// bytes, word 6 >> 2 = 1 gets bit 8 * 2 + 7 = 23, which is the top bit of byte 6.
			block[(int)this.lengthLow >> 2 & 15] |= 1U << 8 * ((int)this.lengthLow & 3) + 7;
			// Words 14 and 15, bytes 56 to 63, must hold the length, so a partial block of 56
			// bytes or more leaves no room. Its block is processed as it stands and a fresh zero
			// block carries the length. With exactly 55 bytes the marker sits in byte 55 and one
			// block is enough.
			if (((int)this.lengthLow & 63) > 55) {
				this.ProcessBlock(block);
				block = new uint[16];
			}

			// Low 32 bits of the length in bits: the byte count times 8, cut to 32 bits.
			block[14] = (uint)((int)this.lengthLow << 3);
			// High 32 bits of the length in bits: the top three bits of lengthLow plus lengthHigh
			// shifted up by three. For lengthLow = 2^29 bytes and lengthHigh = 0, word 14 is 0 and
			// word 15 is 1, which is 2^32 bits.
			block[15] = (uint)this.lengthLow >> 29 | (uint)this.lengthHigh << 3;
			this.ProcessBlock(block);
			// Writes each chaining word out in little-endian order, state[0] first, filling 20
			// bytes.
			this.HashValue = new byte[this.HashSizeValue / 8];
			WriteWord(this.state[0], this.HashValue, 0);
			WriteWord(this.state[1], this.HashValue, 4);
			WriteWord(this.state[2], this.HashValue, 8);
			WriteWord(this.state[3], this.HashValue, 12);
			WriteWord(this.state[4], this.HashValue, 16);
			return this.HashValue;
		}

		/// <summary>
		/// Adds count bytes from data, starting at offset, to the running hash. Whole blocks are
		/// processed as they fill, and any tail stays in buffer for the next call or for HashFinal.
		/// </summary>
		protected override void HashCore(byte[] data, int offset, int count) {
			if (data == null) {
				throw new System.ArgumentNullException("data");
			}

			// Adds count to the byte counter; if the sum would pass 4294967295 the excess wraps
			// into lengthLow and lengthHigh goes up by one. For lengthLow = 4294967290 and count =
			// 10, lengthHigh rises by 1 and lengthLow becomes 4294967300 - 4294967295 - 1 = 4.
			if (this.lengthLow + count <= 4294967295L) {
				this.lengthLow += count;
			} else {
				++this.lengthHigh;
				this.lengthLow = this.lengthLow + count - 4294967295L - 1L;
			}

			// Runs while the input can fill the rest of the buffer; count equal to the free space
			// also enters, so the buffer is never left full. The first pass tops up a partial
			// buffer, and later passes copy whole 64-byte blocks.
			while (count >= this.buffer.Length - this.bufferOffset) {
				Array.Copy(data, offset, this.buffer, this.bufferOffset, this.buffer.Length - this.bufferOffset);
				this.ProcessBuffer();
				// These two updates still use the old bufferOffset, so bufferOffset must be reset
				// only after them; resetting it first would move count and offset by 64 instead of
				// the bytes copied.
				count -= this.buffer.Length - this.bufferOffset;
				offset += this.buffer.Length - this.bufferOffset;
				this.bufferOffset = 0;
			}

			// Keeps the remaining 0 to 63 bytes in buffer after any bytes already there.
			if (count > 0) {
				Array.Copy(data, offset, this.buffer, this.bufferOffset, count);
				this.bufferOffset += count;
			}
		}

		/// <summary>
		/// Turns the 64 buffered bytes into sixteen little-endian words and passes them to
		/// ProcessBlock.
		/// </summary>
		private void ProcessBuffer() {
			uint[] block = new uint[16];
			int offset = 0;

			int index;
			for (index = 0; index < this.buffer.Length / 4; ++index) {
				block[index] = ReadWord(this.buffer, offset);
				offset += 4;
			}

			this.ProcessBlock(block);
		}

		/// <summary>
		/// Runs the compression on one block of sixteen words. Both the left and the right line
		/// start from the current chaining words and run 80 steps, in five groups of 16, each group
		/// with its own step method, word order and shift amounts. Each step changes only two of
		/// the five working variables, so the roles shift by one place from step to step.
		/// </summary>
		private void ProcessBlock(uint[] block) {
			uint leftA = this.state[0];
			uint leftB = this.state[1];
			uint leftC = this.state[2];
			uint leftD = this.state[3];
			uint leftE = this.state[4];
			uint rightA = this.state[0];
			uint rightB = this.state[1];
			uint rightC = this.state[2];
			uint rightD = this.state[3];
			uint rightE = this.state[4];

			uint[] result;
			// Each step call takes the five variables in the current order and writes result[0]
			// back to the variable passed first and result[1] to the one passed third. The next
			// call rotates the order by one, so A, E, D, C and B take turns as the target.
			result = LeftRound1(leftA, leftB, leftC, leftD, leftE, block[0], 11U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound1(leftE, leftA, leftB, leftC, leftD, block[1], 14U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound1(leftD, leftE, leftA, leftB, leftC, block[2], 15U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound1(leftC, leftD, leftE, leftA, leftB, block[3], 12U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound1(leftB, leftC, leftD, leftE, leftA, block[4], 5U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound1(leftA, leftB, leftC, leftD, leftE, block[5], 8U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound1(leftE, leftA, leftB, leftC, leftD, block[6], 7U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound1(leftD, leftE, leftA, leftB, leftC, block[7], 9U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound1(leftC, leftD, leftE, leftA, leftB, block[8], 11U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound1(leftB, leftC, leftD, leftE, leftA, block[9], 13U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound1(leftA, leftB, leftC, leftD, leftE, block[10], 14U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound1(leftE, leftA, leftB, leftC, leftD, block[11], 15U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound1(leftD, leftE, leftA, leftB, leftC, block[12], 6U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound1(leftC, leftD, leftE, leftA, leftB, block[13], 7U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound1(leftB, leftC, leftD, leftE, leftA, block[14], 9U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound1(leftA, leftB, leftC, leftD, leftE, block[15], 8U);
			leftA = result[0];
			leftC = result[1];
			// The second group reads the block words in a fixed permuted order instead of 0 to 15,
			// carrying on the variable rotation from the first group.
			result = LeftRound2(leftE, leftA, leftB, leftC, leftD, block[7], 7U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound2(leftD, leftE, leftA, leftB, leftC, block[4], 6U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound2(leftC, leftD, leftE, leftA, leftB, block[13], 8U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound2(leftB, leftC, leftD, leftE, leftA, block[1], 13U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound2(leftA, leftB, leftC, leftD, leftE, block[10], 11U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound2(leftE, leftA, leftB, leftC, leftD, block[6], 9U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound2(leftD, leftE, leftA, leftB, leftC, block[15], 7U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound2(leftC, leftD, leftE, leftA, leftB, block[3], 15U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound2(leftB, leftC, leftD, leftE, leftA, block[12], 7U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound2(leftA, leftB, leftC, leftD, leftE, block[0], 12U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound2(leftE, leftA, leftB, leftC, leftD, block[9], 15U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound2(leftD, leftE, leftA, leftB, leftC, block[5], 9U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound2(leftC, leftD, leftE, leftA, leftB, block[2], 11U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound2(leftB, leftC, leftD, leftE, leftA, block[14], 7U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound2(leftA, leftB, leftC, leftD, leftE, block[11], 13U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound2(leftE, leftA, leftB, leftC, leftD, block[8], 12U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound3(leftD, leftE, leftA, leftB, leftC, block[3], 11U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound3(leftC, leftD, leftE, leftA, leftB, block[10], 13U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound3(leftB, leftC, leftD, leftE, leftA, block[14], 6U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound3(leftA, leftB, leftC, leftD, leftE, block[4], 7U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound3(leftE, leftA, leftB, leftC, leftD, block[9], 14U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound3(leftD, leftE, leftA, leftB, leftC, block[15], 9U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound3(leftC, leftD, leftE, leftA, leftB, block[8], 13U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound3(leftB, leftC, leftD, leftE, leftA, block[1], 15U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound3(leftA, leftB, leftC, leftD, leftE, block[2], 14U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound3(leftE, leftA, leftB, leftC, leftD, block[7], 8U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound3(leftD, leftE, leftA, leftB, leftC, block[0], 13U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound3(leftC, leftD, leftE, leftA, leftB, block[6], 6U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound3(leftB, leftC, leftD, leftE, leftA, block[13], 5U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound3(leftA, leftB, leftC, leftD, leftE, block[11], 12U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound3(leftE, leftA, leftB, leftC, leftD, block[5], 7U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound3(leftD, leftE, leftA, leftB, leftC, block[12], 5U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound4(leftC, leftD, leftE, leftA, leftB, block[1], 11U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound4(leftB, leftC, leftD, leftE, leftA, block[9], 12U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound4(leftA, leftB, leftC, leftD, leftE, block[11], 14U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound4(leftE, leftA, leftB, leftC, leftD, block[10], 15U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound4(leftD, leftE, leftA, leftB, leftC, block[0], 14U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound4(leftC, leftD, leftE, leftA, leftB, block[8], 15U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound4(leftB, leftC, leftD, leftE, leftA, block[12], 9U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound4(leftA, leftB, leftC, leftD, leftE, block[4], 8U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound4(leftE, leftA, leftB, leftC, leftD, block[13], 9U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound4(leftD, leftE, leftA, leftB, leftC, block[3], 14U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound4(leftC, leftD, leftE, leftA, leftB, block[7], 5U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound4(leftB, leftC, leftD, leftE, leftA, block[15], 6U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound4(leftA, leftB, leftC, leftD, leftE, block[14], 8U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound4(leftE, leftA, leftB, leftC, leftD, block[5], 6U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound4(leftD, leftE, leftA, leftB, leftC, block[6], 5U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound4(leftC, leftD, leftE, leftA, leftB, block[2], 12U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound5(leftB, leftC, leftD, leftE, leftA, block[4], 9U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound5(leftA, leftB, leftC, leftD, leftE, block[0], 15U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound5(leftE, leftA, leftB, leftC, leftD, block[5], 5U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound5(leftD, leftE, leftA, leftB, leftC, block[9], 11U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound5(leftC, leftD, leftE, leftA, leftB, block[7], 6U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound5(leftB, leftC, leftD, leftE, leftA, block[12], 8U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound5(leftA, leftB, leftC, leftD, leftE, block[2], 13U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound5(leftE, leftA, leftB, leftC, leftD, block[10], 12U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound5(leftD, leftE, leftA, leftB, leftC, block[14], 5U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound5(leftC, leftD, leftE, leftA, leftB, block[1], 12U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound5(leftB, leftC, leftD, leftE, leftA, block[3], 13U);
			leftB = result[0];
			leftD = result[1];
			result = LeftRound5(leftA, leftB, leftC, leftD, leftE, block[8], 14U);
			leftA = result[0];
			leftC = result[1];
			result = LeftRound5(leftE, leftA, leftB, leftC, leftD, block[11], 11U);
			leftE = result[0];
			leftB = result[1];
			result = LeftRound5(leftD, leftE, leftA, leftB, leftC, block[6], 8U);
			leftD = result[0];
			leftA = result[1];
			result = LeftRound5(leftC, leftD, leftE, leftA, leftB, block[15], 5U);
			leftC = result[0];
			leftE = result[1];
			result = LeftRound5(leftB, leftC, leftD, leftE, leftA, block[13], 6U);
			leftB = result[0];
			leftD = result[1];
			// The right line starts again from the same chaining words; it does not use any left
			// result until the final combination.
			result = RightRound1(rightA, rightB, rightC, rightD, rightE, block[5], 8U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound1(rightE, rightA, rightB, rightC, rightD, block[14], 9U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound1(rightD, rightE, rightA, rightB, rightC, block[7], 9U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound1(rightC, rightD, rightE, rightA, rightB, block[0], 11U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound1(rightB, rightC, rightD, rightE, rightA, block[9], 13U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound1(rightA, rightB, rightC, rightD, rightE, block[2], 15U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound1(rightE, rightA, rightB, rightC, rightD, block[11], 15U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound1(rightD, rightE, rightA, rightB, rightC, block[4], 5U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound1(rightC, rightD, rightE, rightA, rightB, block[13], 7U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound1(rightB, rightC, rightD, rightE, rightA, block[6], 7U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound1(rightA, rightB, rightC, rightD, rightE, block[15], 8U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound1(rightE, rightA, rightB, rightC, rightD, block[8], 11U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound1(rightD, rightE, rightA, rightB, rightC, block[1], 14U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound1(rightC, rightD, rightE, rightA, rightB, block[10], 14U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound1(rightB, rightC, rightD, rightE, rightA, block[3], 12U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound1(rightA, rightB, rightC, rightD, rightE, block[12], 6U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound2(rightE, rightA, rightB, rightC, rightD, block[6], 9U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound2(rightD, rightE, rightA, rightB, rightC, block[11], 13U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound2(rightC, rightD, rightE, rightA, rightB, block[3], 15U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound2(rightB, rightC, rightD, rightE, rightA, block[7], 7U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound2(rightA, rightB, rightC, rightD, rightE, block[0], 12U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound2(rightE, rightA, rightB, rightC, rightD, block[13], 8U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound2(rightD, rightE, rightA, rightB, rightC, block[5], 9U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound2(rightC, rightD, rightE, rightA, rightB, block[10], 11U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound2(rightB, rightC, rightD, rightE, rightA, block[14], 7U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound2(rightA, rightB, rightC, rightD, rightE, block[15], 7U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound2(rightE, rightA, rightB, rightC, rightD, block[8], 12U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound2(rightD, rightE, rightA, rightB, rightC, block[12], 7U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound2(rightC, rightD, rightE, rightA, rightB, block[4], 6U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound2(rightB, rightC, rightD, rightE, rightA, block[9], 15U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound2(rightA, rightB, rightC, rightD, rightE, block[1], 13U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound2(rightE, rightA, rightB, rightC, rightD, block[2], 11U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound3(rightD, rightE, rightA, rightB, rightC, block[15], 9U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound3(rightC, rightD, rightE, rightA, rightB, block[5], 7U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound3(rightB, rightC, rightD, rightE, rightA, block[1], 15U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound3(rightA, rightB, rightC, rightD, rightE, block[3], 11U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound3(rightE, rightA, rightB, rightC, rightD, block[7], 8U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound3(rightD, rightE, rightA, rightB, rightC, block[14], 6U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound3(rightC, rightD, rightE, rightA, rightB, block[6], 6U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound3(rightB, rightC, rightD, rightE, rightA, block[9], 14U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound3(rightA, rightB, rightC, rightD, rightE, block[11], 12U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound3(rightE, rightA, rightB, rightC, rightD, block[8], 13U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound3(rightD, rightE, rightA, rightB, rightC, block[12], 5U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound3(rightC, rightD, rightE, rightA, rightB, block[2], 14U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound3(rightB, rightC, rightD, rightE, rightA, block[10], 13U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound3(rightA, rightB, rightC, rightD, rightE, block[0], 13U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound3(rightE, rightA, rightB, rightC, rightD, block[4], 7U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound3(rightD, rightE, rightA, rightB, rightC, block[13], 5U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound4(rightC, rightD, rightE, rightA, rightB, block[8], 15U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound4(rightB, rightC, rightD, rightE, rightA, block[6], 5U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound4(rightA, rightB, rightC, rightD, rightE, block[4], 8U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound4(rightE, rightA, rightB, rightC, rightD, block[1], 11U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound4(rightD, rightE, rightA, rightB, rightC, block[3], 14U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound4(rightC, rightD, rightE, rightA, rightB, block[11], 14U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound4(rightB, rightC, rightD, rightE, rightA, block[15], 6U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound4(rightA, rightB, rightC, rightD, rightE, block[0], 14U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound4(rightE, rightA, rightB, rightC, rightD, block[5], 6U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound4(rightD, rightE, rightA, rightB, rightC, block[12], 9U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound4(rightC, rightD, rightE, rightA, rightB, block[2], 12U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound4(rightB, rightC, rightD, rightE, rightA, block[13], 9U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound4(rightA, rightB, rightC, rightD, rightE, block[9], 12U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound4(rightE, rightA, rightB, rightC, rightD, block[7], 5U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound4(rightD, rightE, rightA, rightB, rightC, block[10], 15U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound4(rightC, rightD, rightE, rightA, rightB, block[14], 8U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound5(rightB, rightC, rightD, rightE, rightA, block[12], 8U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound5(rightA, rightB, rightC, rightD, rightE, block[15], 5U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound5(rightE, rightA, rightB, rightC, rightD, block[10], 12U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound5(rightD, rightE, rightA, rightB, rightC, block[4], 9U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound5(rightC, rightD, rightE, rightA, rightB, block[1], 12U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound5(rightB, rightC, rightD, rightE, rightA, block[5], 5U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound5(rightA, rightB, rightC, rightD, rightE, block[8], 14U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound5(rightE, rightA, rightB, rightC, rightD, block[7], 6U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound5(rightD, rightE, rightA, rightB, rightC, block[6], 8U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound5(rightC, rightD, rightE, rightA, rightB, block[2], 13U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound5(rightB, rightC, rightD, rightE, rightA, block[13], 6U);
			rightB = result[0];
			rightD = result[1];
			result = RightRound5(rightA, rightB, rightC, rightD, rightE, block[14], 5U);
			rightA = result[0];
			rightC = result[1];
			result = RightRound5(rightE, rightA, rightB, rightC, rightD, block[0], 15U);
			rightE = result[0];
			rightB = result[1];
			result = RightRound5(rightD, rightE, rightA, rightB, rightC, block[3], 13U);
			rightD = result[0];
			rightA = result[1];
			result = RightRound5(rightC, rightD, rightE, rightA, rightB, block[9], 11U);
			rightC = result[0];
			rightE = result[1];
			result = RightRound5(rightB, rightC, rightD, rightE, rightA, block[11], 11U);
			rightB = result[0];
			rightD = result[1];
			// Folds both lines into the chaining words: each new word is an old neighbour plus one
			// left and one right variable, taken cyclically. rightD holds the new state[0] until
			// the end, because state[0] is still read in the step that sets state[4] and must keep
			// its old value until then.
			rightD += leftC + this.state[1];
			this.state[1] = this.state[2] + leftD + rightE;
			this.state[2] = this.state[3] + leftE + rightA;
			this.state[3] = this.state[4] + leftA + rightB;
			this.state[4] = this.state[0] + leftB + rightC;
			this.state[0] = rightD;
		}

		/// <summary>
		/// Reads four bytes as one little-endian word; bytes 01 02 03 04 give 0x04030201. The masks
		/// clear nothing that the shifts leave set.
		/// </summary>
		private static uint ReadWord(byte[] data, int offset) {
			return (uint)data[offset + 3] << 24 & 4278190080U | (uint)data[offset + 2] << 16 & 16711680U | (uint)data[offset + 1] << 8 & 65280U | data[offset] & 255U;
		}

		/// <summary>
		/// Writes value as four little-endian bytes at output[offset] to output[offset + 3], which
		/// reverses ReadWord.
		/// </summary>
		private static void WriteWord(uint value, byte[] output, int offset) {
			int index = offset + 3;
			output[index] = (byte)(value >> 24 & 255U);
			index = offset + 2;
			output[index] = (byte)(value >> 16 & 255U);
			index = offset + 1;
			output[index] = (byte)(value >> 8 & 255U);
			index = offset;
			output[index] = (byte)(value & 255U);
		}

		/// <summary>
		/// Rotates the 32 bits left by count; this file passes counts of 5 to 15 only.
		/// </summary>
		private static uint RotateLeft(uint value, uint count) {
			return value << (int)count | value >> 32 - (int)count;
		}

		/// <summary>
		/// Bitwise parity of the three inputs.
		/// </summary>
		private static uint F1(uint x, uint y, uint z) {
			return x ^ y ^ z;
		}

		/// <summary>
		/// For each bit, takes y where x is 1 and z where x is 0.
		/// </summary>
		private static uint F2(uint x, uint y, uint z) {
			return x & y | ~x & z;
		}

		/// <summary>
		/// OR of x with the complement of y, then XOR with z.
		/// </summary>
		private static uint F3(uint x, uint y, uint z) {
			return (x | ~y) ^ z;
		}

		/// <summary>
		/// For each bit, takes x where z is 1 and y where z is 0.
		/// </summary>
		private static uint F4(uint x, uint y, uint z) {
			return x & z | y & ~z;
		}

		/// <summary>
		/// XOR of x with the OR of y and the complement of z.
		/// </summary>
		private static uint F5(uint x, uint y, uint z) {
			return x ^ (y | ~z);
		}

		/// <summary>
		/// One step: a becomes rotl(a + f(b, c, d) + word, shift) + e and c is rotated left by 10;
		/// only these two change, so they are the two entries returned. All sums wrap modulo 2^32,
		/// because uint arithmetic is unchecked unless checked mode is on.
		/// </summary>
		private static uint[] LeftRound1(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F1(b, c, d) + word;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Same step shape as LeftRound1, using the select-by-x function and adding a fixed
		/// constant.
		/// </summary>
		private static uint[] LeftRound2(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F2(b, c, d) + word + 1518500249U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Same step shape, using F3 and its own fixed constant.
		/// </summary>
		private static uint[] LeftRound3(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F3(b, c, d) + word + 1859775393U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Same step shape, using the select-by-z function and its own fixed constant.
		/// </summary>
		private static uint[] LeftRound4(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F4(b, c, d) + word + 2400959708U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Same step shape, using F5 and its own fixed constant; it is used for the last 16 left
		/// steps.
		/// </summary>
		private static uint[] LeftRound5(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F5(b, c, d) + word + 2840853838U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Last right group: the right line takes the boolean functions in reverse order, so this
		/// group uses F1 and adds no constant, like the first left group.
		/// </summary>
		private static uint[] RightRound5(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F1(b, c, d) + word;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Fourth right group, using F2 and its own fixed constant.
		/// </summary>
		private static uint[] RightRound4(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F2(b, c, d) + word + 2053994217U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Third right group, using F3 with a constant different from the left line's F3 group.
		/// </summary>
		private static uint[] RightRound3(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F3(b, c, d) + word + 1836072691U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// Second right group, using F4 and its own fixed constant.
		/// </summary>
		private static uint[] RightRound2(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F4(b, c, d) + word + 1548603684U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}

		/// <summary>
		/// First right group, using F5 and its own fixed constant; ProcessBlock calls it for the
		/// first 16 right steps.
		/// </summary>
		private static uint[] RightRound1(uint a, uint b, uint c, uint d, uint e, uint word, uint shift) {
			a += F5(b, c, d) + word + 1352829926U;
			a = RotateLeft(a, shift) + e;
			c = RotateLeft(c, 10U);
			uint[] result = new uint[]{a, c};
			return result;
		}
	}
}
