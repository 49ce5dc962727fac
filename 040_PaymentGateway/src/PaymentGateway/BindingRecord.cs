/*
 * Subclasses FormRequest, handing the key and value straight to its constructor.
 */
using System;

namespace PaymentGateway
{
	internal class BindingRecord:FormRequest
	{
		public BindingRecord(System.Object key, System.Object value): base(key, value)
		{
		}
	}
}
