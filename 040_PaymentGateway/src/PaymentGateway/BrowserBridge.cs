/*
 * Adapts CreditCardGateway with SSL switched on, keeping the owner as the error target when it
 * implements IServerErrorEvents. Status lines are stored in statusLine, and cookie form data is
 * handed to SetCookie.
 */
using System;
namespace PaymentGateway
{	
	internal sealed class BrowserBridge:CreditCardGateway
	{
		private IServerErrorEvents serverEvents = null;
		public BrowserBridge(System.Object owner, System.Object target):base(owner, target)
		{
			sslEnabled = true;
			if (owner is IServerErrorEvents)
			{
				serverEvents = (IServerErrorEvents) owner;
			}
			
			// Failures in ResetState and in form processing are swallowed, so neither the
			// constructor nor OnSetCookie throws a CodedException.
			try
			{
				ResetState();
			}
			catch (CodedException)
			{
			}
		}
		public override void OnStatusLine(string value, bool[] flags)
		{
			statusLine.Set(value);
		}
		public override void FireError(int code, string description)
		{
			// If the owner does not implement IServerErrorEvents, errors are dropped silently.
			if (serverEvents != null)
				serverEvents.FireError(code, description);
		}
		public override void OnSetCookie(string action, string formData,string extra1,string extra2,string extra3,bool flag)
		{
			try
			{
				SetCookie(action, formData);
			}
			catch (CodedException)
			{
			}
		}
	}
}
