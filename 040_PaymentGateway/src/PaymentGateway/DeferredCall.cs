/*
 * Holds at most one pending callback for a target. A Schedule method stores its arguments and a
 * call code, Invoke runs that call and then pulses syncRoot, and IsIdle reports whether nothing is
 * waiting.
 */
namespace PaymentGateway
{
	internal sealed class DeferredCall
	{
		private ObjectPairBase target = null;
		private object syncRoot = null;
		
		/// <summary>
		/// 0 means nothing is scheduled; 1 to 4 select the callback that Invoke makes.
		/// </summary>
		private int pendingCall = 0;
		private int number = 0;
		private string firstText = "";
		private string secondText = "";
		private bool flag = false;
		private long longValue = 0;
		private long offset = 0;
		private byte[] data = ChannelState.EmptyBytes;
		private string thirdText = "";

		internal DeferredCall(ObjectPairBase a, object b)
		{
			this.target = a;
			this.syncRoot = b;
		}

		internal void Invoke()
		{
			int num = this.pendingCall;
			// Clearing the code before dispatch keeps any call that the callback schedules itself.
			this.pendingCall = 0;
			switch (num)
			{
				case 1:
					this.target.OnStartTransfer(this.number);
					break;

				case 2:
					this.target.OnDirList(this.firstText, this.secondText, this.flag, this.longValue, this.thirdText);
					break;

				case 3:
					this.target.OnTransfer(this.number, this.offset, this.data);
					break;

				case 4:
					this.target.OnEndTransfer(this.number);
					break;
			}
			// This runs even when no call was pending.
			RuntimeHelper.PulseAll(this.syncRoot);
		}


		internal bool IsIdle()
		{
			return this.pendingCall == 0;
		}

		internal void ScheduleIdCall(int a)
		{
			this.number = a;
			this.pendingCall = 1;
		}

		internal void ScheduleTextCall(string a, string b, bool e, long f, string g)
		{
			this.firstText = a;
			this.secondText = b;
			this.flag = e;
			this.longValue = f;
			this.thirdText = g;
			this.pendingCall = 2;
		}

		internal void ScheduleBytesCall(int a, long b, byte[] e)
		{
			this.number = a;
			this.offset = b;
			// The array is kept by reference, not copied.
			this.data = e;
			this.pendingCall = 3;
		}

		internal void ScheduleNumberCall(int a)
		{
			this.number = a;
			this.pendingCall = 4;
		}
	}
}
