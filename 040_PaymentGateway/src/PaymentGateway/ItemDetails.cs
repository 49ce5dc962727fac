/*
 * Holds the fields of one recurring-billing response: an approved flag and twelve text buffers.
 * The fields are protected internal, so other code in the assembly can fill them directly as well
 * as through the setters. Clone copies every buffer, and WriteFields runs entity decoding over
 * most of the stored text, leaving Data untouched.
 */
using System;

namespace PaymentGateway
{
	/// <summary>
	/// A recurring-billing response (engine of EPRecurringResponse) kept as text buffers.
	/// </summary>
	internal sealed class ItemDetails : System.ICloneable
	{
		public  System.Object Clone()
		{
			// MemberwiseClone carries Approved across; each buffer is then rebuilt from its text,
			// so the copy and the original change independently.
			ItemDetails copy = (ItemDetails) MemberwiseClone();
			copy.ApprovalCode = new TextBuffer(ApprovalCode.GetText());
			copy.AvsResult = new TextBuffer(AvsResult.GetText());
			copy.Code = new TextBuffer(Code.GetText());
			copy.CvvResult = new TextBuffer(CvvResult.GetText());
			copy.Data = new TextBuffer(Data.GetText());
			copy.ErrorCode = new TextBuffer(ErrorCode.GetText());
			copy.ErrorText = new TextBuffer(ErrorText.GetText());
			copy.InvoiceNumber = new TextBuffer(InvoiceNumber.GetText());
			copy.ProcessorCode = new TextBuffer(ProcessorCode.GetText());
			copy.Text = new TextBuffer(Text.GetText());
			copy.TransactionId = new TextBuffer(TransactionId.GetText());
			copy.SubscriptionId = new TextBuffer(SubscriptionId.GetText());
			return copy;
		}
		/// <summary>
		/// Starts false after Reset and changes only through SetApproved or a direct write.
		/// </summary>
		protected internal bool Approved;
		protected internal TextBuffer ApprovalCode = new TextBuffer();
		protected internal TextBuffer AvsResult = new TextBuffer();
		protected internal TextBuffer Code = new TextBuffer();
		protected internal TextBuffer CvvResult = new TextBuffer();
		protected internal TextBuffer Data = new TextBuffer();
		protected internal TextBuffer ErrorCode = new TextBuffer();
		protected internal TextBuffer ErrorText = new TextBuffer();
		protected internal TextBuffer InvoiceNumber = new TextBuffer();
		protected internal TextBuffer ProcessorCode = new TextBuffer();
		protected internal TextBuffer Text = new TextBuffer();
		protected internal TextBuffer TransactionId = new TextBuffer();
		protected internal TextBuffer SubscriptionId = new TextBuffer();
		
		/// <summary>
		/// Field initializers have already created the buffers, so Reset only clears them and sets
		/// Approved to false.
		/// </summary>
		public ItemDetails()
		{
			Reset();
		}

		
		/// <summary>
		/// Any bool is stored as given; no other field is cleared when approval changes.
		/// </summary>
		public int SetApproved(bool bPasswordAuth)
		{
			Approved = bPasswordAuth;
			return 0;
		}
		
		/// <summary>
		/// Each setter stores its argument in the buffer named by the method, whatever the
		/// parameter is called, and returns 0 regardless of what TextBuffer.Set returns.
		/// </summary>
		public int SetApprovalCode(string bstrLogin)
		{
			ApprovalCode.Set(bstrLogin);
			return 0;
		}
		
		public int SetAvsResult(string bstrPassword)
		{
			AvsResult.Set(bstrPassword);
			return 0;
		}
		
		public int SetCode(string bstrMerchantId)
		{
			Code.Set(bstrMerchantId);
			return 0;
		}
		
		public int SetCvvResult(string bstrMerchantKey)
		{
			CvvResult.Set(bstrMerchantKey);
			return 0;
		}
		
		public int SetData(string bstrMode)
		{
			Data.Set(bstrMode);
			return 0;
		}
		
		public int SetErrorCode(string bstrAuthAction)
		{
			ErrorCode.Set(bstrAuthAction);
			return 0;
		}
		
		public int SetErrorText(string bstrTxnResultResponse)
		{
			ErrorText.Set(bstrTxnResultResponse);
			return 0;
		}
		
		public int SetInvoiceNumber(string bstrAuthCode)
		{
			this.InvoiceNumber.Set(bstrAuthCode);
			return 0;
		}
		
		public int SetProcessorCode(string bstrTxnId)
		{
			ProcessorCode.Set(bstrTxnId);
			return 0;
		}
		
		public int SetText(string bstrError)
		{
			Text.Set(bstrError);
			return 0;
		}
		
		public int SetTransactionId(string bstrExceptionInfo)
		{
			this.TransactionId.Set(bstrExceptionInfo);
			return 0;
		}
		
		/// <summary>
		/// SubscriptionId is the one buffer here that PaymentData does not have.
		/// </summary>
		public int SetSubscriptionId(string bstrXmlPayload)
		{
			SubscriptionId.Set(bstrXmlPayload);
			return 0;
		}
		
		public  bool IsApproved()
		{
			return  this.Approved;
		}
		
		public  string GetApprovalCode()
		{
			return ApprovalCode.GetText() ;
		}
		
		
		public  string GetAvsResult()
		{
			return AvsResult.GetText() ;
		}
		
		
		public  string GetCode()
		{
			return Code.GetText() ;
		}
		
		
		public  string GetCvvResult()
		{
			return CvvResult.GetText() ;
		}
		
		
		public  string GetData()
		{
			return Data.GetText() ;
		}
		
		
		public  string GetErrorCode()
		{
			return ErrorCode.GetText() ;
		}
		
		
		public  string GetErrorText()
		{
			return ErrorText.GetText() ;
		}
		
		
		public  string GetInvoiceNumber()
		{
			return this.InvoiceNumber.GetText() ;
		}
		
		
		public  string GetProcessorCode()
		{
			return ProcessorCode.GetText() ;
		}
		
		
		public  string GetText()
		{
			return Text.GetText() ;
		}
		
		
		public  string GetTransactionId()
		{
			return this.TransactionId.GetText() ;
		}
		
		
		public  string GetSubscriptionId()
		{
			return SubscriptionId.GetText() ;
		}
		/// <summary>
		/// Sets Approved to false and empties every field; the constructor relies on this to start
		/// from a known state.
		/// </summary>
		protected internal int Reset()
		{
			Approved = false;
			ApprovalCode.Clear();
			AvsResult.Clear();
			Code.Clear();
			CvvResult.Clear();
			Data.Clear();
			ErrorCode.Clear();
			ErrorText.Clear();
			this.InvoiceNumber.Clear();
			ProcessorCode.Clear();
			Text.Clear();
			this.TransactionId.Clear();
			SubscriptionId.Clear() ;
			return 0;
		}
		/// <summary>
		/// Decoding runs on eleven of the twelve buffers, with Data left as stored. A fresh writer
		/// is made on each call, and the return code is never changed, so the method always returns
		/// 0.
		/// </summary>
		protected internal int WriteFields()
		{
			int ret_code = 0;
			ColumnWriter out1 = new ColumnWriter();
			out1.DecodeEntities(ApprovalCode);
			out1.DecodeEntities(AvsResult);
			out1.DecodeEntities(Code);
			out1.DecodeEntities(CvvResult);
			out1.DecodeEntities(ErrorCode);
			out1.DecodeEntities(ErrorText);
			out1.DecodeEntities(this.InvoiceNumber);
			out1.DecodeEntities(ProcessorCode);
			out1.DecodeEntities(Text);
			out1.DecodeEntities(this.TransactionId);
			out1.DecodeEntities(SubscriptionId);
			return ret_code;
		}
	}
}
