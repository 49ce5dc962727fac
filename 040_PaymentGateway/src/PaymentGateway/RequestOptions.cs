/*
 * Stores a payment schedule as six text values for dates, frequency and amounts, plus two payment
 * counts. Clone gives a copy its own six buffers. No setter validates or converts its value, so
 * dates and amounts stay exactly as the given text.
 */
using System;
namespace PaymentGateway
{	
	/// <summary>
	/// Holds a recurring payment schedule (EPPaymentSchedule); the constructor calls Reset, so a new instance starts with
	/// empty strings and zero values.
	/// </summary>
	internal sealed class RequestOptions : ChannelState, System.ICloneable
	{
		public  System.Object Clone()
		{
			// MemberwiseClone copies the two counts and leaves XmlWriter shared between the copy
			// and the original; only the six buffers are rebuilt.
			RequestOptions copy = (RequestOptions) MemberwiseClone();
			copy.endDate = new TextBuffer(endDate.GetText());
			copy.frequencyUnit = new TextBuffer(frequencyUnit.GetText());
			copy.frequency = new TextBuffer(frequency.GetText());
			copy.initialAmount = new TextBuffer(initialAmount.GetText());
			copy.recurAmount = new TextBuffer(recurAmount.GetText());
			copy.startDate = new TextBuffer(startDate.GetText());
			return copy;
		}
		private int totalPayments;
		private int trialPayments;
		
		private TextBuffer endDate = new TextBuffer();
		private TextBuffer frequencyUnit = new TextBuffer();
		private TextBuffer frequency = new TextBuffer();
		private TextBuffer initialAmount = new TextBuffer();
		private TextBuffer recurAmount = new TextBuffer();
		private TextBuffer startDate = new TextBuffer();

		internal ColumnWriter XmlWriter = new ColumnWriter();
		
		public RequestOptions() : base(new System.Object())
		{
			this.Reset();
		}
		
		/// <summary>
		/// Each text setter stores the value as given and returns what TextBuffer.Set returns; the
		/// end date is not compared with the start date.
		/// </summary>
		public int SetEndDate(string value)
		{
			return endDate.Set(value);
		}
		
		public int SetFrequencyUnit(string value)
		{
			return frequencyUnit.Set(value);
		}
		
		public int SetFrequency(string value)
		{
			return frequency.Set(value);
		}
		
		public int SetInitialAmount(string value)
		{
			return this.initialAmount.Set(value);
		}
		
		public int SetRecurAmount(string value)
		{
			return recurAmount.Set(value);
		}
		
		public int SetStartDate(string value)
		{
			return startDate.Set(value);
		}
		
		/// <summary>
		/// Returns 0 in every case; a negative count is stored like any other.
		/// </summary>
		public int SetTotalPayments(int value)
		{
			this.totalPayments = value;
			return 0;
		}
		
		public int SetTrialPayments(int value)
		{
			trialPayments = value;
			return 0;
		}
		
		
		public  string GetEndDate()
		{
			return endDate.GetText() ;
		}
		
		
		public  string GetFrequencyUnit()
		{
			return frequencyUnit.GetText() ;
		}
		
		
		public  string GetFrequency()
		{
			return frequency.GetText() ;
		}
		
		
		public  string GetInitialAmount()
		{
			return this.initialAmount.GetText() ;
		}
		
		
		public  string GetRecurAmount()
		{
			return recurAmount.GetText() ;
		}
		
		
		public  string GetStartDate()
		{
			return startDate.GetText() ;
		}
		
		/// <summary>
		/// Reads back exactly what the last set or Reset stored, which is 0 after Reset.
		/// </summary>
		public int GetTotalPayments()
		{
			return  this.totalPayments;
		}
		
		public int GetTrialPayments()
		{
			return  this.trialPayments;
		}

		/// <summary>
		/// Total and trial payments go back to 0; SetTotalPayments and SetTrialPayments do no range checks, so any int is
		/// stored as given.
		/// </summary>
		public int Reset()
		{
			int ret_code = 0;
			endDate.Clear();
			frequencyUnit.Clear();
			frequency.Clear();
			recurAmount.Clear();
			startDate.Clear();
			this.SetTotalPayments(0);
			// The initial amount is cleared after the counts, but each step touches its own field,
			// so the order has no effect.
			this.initialAmount.Clear();
			this.SetTrialPayments(0) ;
			return ret_code;
		}
	}
}
