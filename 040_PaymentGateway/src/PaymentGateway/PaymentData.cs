/*
 * Holds one transaction response: an approved flag and twelve text buffers that other code in the
 * assembly can fill directly or through the setters. Clone gives the copy independent buffers, and
 * WriteFields decodes entities in the stored text. Data can also be set from a byte array.
 * Compared with ItemDetails, it carries an approved amount and no subscription id.
 */
using System;
namespace PaymentGateway
{	
	/// <summary>
	/// A transaction response (engine of EPResponse).
	/// </summary>
	internal sealed class PaymentData : System.ICloneable
	{
		public  System.Object Clone()
		{
			// MemberwiseClone copies the Approved flag; the twelve buffers are rebuilt from their
			// text, so edits to the copy do not reach the original.
			PaymentData copy = (PaymentData) MemberwiseClone();
			copy.ApprovalCode = new TextBuffer(ApprovalCode.GetText());
			copy.ApprovedAmount = new TextBuffer(ApprovedAmount.GetText());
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
			return copy;
		}
		protected internal bool Approved;
		protected internal TextBuffer ApprovalCode = new TextBuffer();
		protected internal TextBuffer ApprovedAmount = new TextBuffer();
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
		
		/// <summary>
		/// Field initializers create the buffers first, so Reset only needs to clear them and set
		/// Approved to false.
		/// </summary>
		public PaymentData()
		{
			Reset();
		}
		
		
		
		public int SetApproved(bool bPasswordAuth)
		{
			this.Approved = bPasswordAuth;
			return 0;
		}
		
		/// <summary>
		/// Setters put the argument into the buffer named by the method, whatever the parameter is
		/// called, and return 0 without passing on the result of TextBuffer.Set.
		/// </summary>
		public int SetApprovalCode(string bstrLogin)
		{
			ApprovalCode.Set(bstrLogin);
			return 0;
		}
		
		public int SetApprovedAmount(string bstrPassword)
		{
			ApprovedAmount.Set(bstrPassword);
			return 0;
		}
		
		public int SetAvsResult(string bstrMerchantId)
		{
			AvsResult.Set(bstrMerchantId);
			return 0;
		}
		
		public int SetCode(string bstrMerchantKey)
		{
			Code.Set(bstrMerchantKey);
			return 0;
		}
		
		public int SetCvvResult(string bstrAction)
		{
			CvvResult.Set(bstrAction);
			return 0;
		}
		
		public int SetData(string bstrPaymentType)
		{
			Data.Set(bstrPaymentType);
			return 0;
		}
		
		/// <summary>
		/// The byte overload hands the array to SetUtf8Bytes instead of Set; the string overload
		/// stores the text as given.
		/// </summary>
		public int SetData(byte[] bInputData)
		{
			Data.SetUtf8Bytes(bInputData);
			return 0;
		}
		
		public int SetErrorCode(string bstrCheck)
		{
			ErrorCode.Set(bstrCheck);
			return 0;
		}
		
		public int SetErrorText(string bstrAccount)
		{
			ErrorText.Set(bstrAccount);
			return 0;
		}
		
		public int SetInvoiceNumber(string bstrCreditCard)
		{
			this.InvoiceNumber.Set(bstrCreditCard);
			return 0;
		}
		
		public int SetProcessorCode(string bstrCustomer)
		{
			ProcessorCode.Set(bstrCustomer);
			return 0;
		}
		
		public int SetText(string bstrSuccessURL)
		{
			Text.Set(bstrSuccessURL);
			return 0;
		}
		
		public int SetTransactionId(string bstrCallbackURL)
		{
			this.TransactionId.Set(bstrCallbackURL);
			return 0;
		}
		
		
		/// <summary>
		/// Reflects only the last SetApproved call or direct write; no text field sets it.
		/// </summary>
		public  bool IsApproved()
		{
			return  this.Approved;
		}
		
		public  string GetApprovalCode()
		{
			return ApprovalCode.GetText() ;
		}
		
		
		public  string GetApprovedAmount()
		{
			return ApprovedAmount.GetText() ;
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
		/// <summary>
		/// Clears the approved flag and every field; the
		/// constructor relies on it.
		/// </summary>
		protected internal int Reset()
		{
			this.Approved = false;
			ApprovalCode.Clear();
			ApprovedAmount.Clear();
			AvsResult.Clear();
			Code.Clear();
			CvvResult.Clear();
			Data.Clear();
			ErrorCode.Clear();
			ErrorText.Clear();
			this.InvoiceNumber.Clear();
			ProcessorCode.Clear();
			Text.Clear();
			this.TransactionId.Clear() ;
			return 0;
		}
		/// <summary>
		/// Decoding covers eleven of the twelve buffers, in field order, and skips Data; a new
		/// writer is created on each call, and the result is always 0.
		/// </summary>
		protected internal int WriteFields()
		{
			int ret_code = 0;
			ColumnWriter out1 = new ColumnWriter();
			out1.DecodeEntities(ApprovalCode);
			out1.DecodeEntities(ApprovedAmount);
			out1.DecodeEntities(AvsResult);
			out1.DecodeEntities(Code);
			out1.DecodeEntities(CvvResult);
			out1.DecodeEntities(ErrorCode);
			out1.DecodeEntities(ErrorText);
			out1.DecodeEntities(this.InvoiceNumber);
			out1.DecodeEntities(ProcessorCode);
			out1.DecodeEntities(Text);
			out1.DecodeEntities(this.TransactionId);
			return ret_code;
		}
	}
}
