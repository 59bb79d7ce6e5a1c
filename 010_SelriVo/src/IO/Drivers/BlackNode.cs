using System;

namespace SelriVo.IO.Drivers
{
	// Summary:
	//   Represents a member of a blacklist of a channel
	internal class BlackNode
	{
		// Summary:
		//    Number of responses for this node...
		internal Int32 TimeoutResponses;

		private bool m_settimestamp;

		// Summary:
		//   Initializes a instance of this class
		internal BlackNode ()
		{
			// Starts with no entry time and a count of one timeout response.
			this.ResetEnterTimeStamp();
			this.TimeoutResponses = 1;
		}

		//     Time of the entry in the blacklist
		internal DateTime EnterTimeStamp=DateTime.MinValue;

		//     Set Enter TimeStamp (only once) to know when detected to enter in black list
		internal void SetEnterTimeStamp ()
		{
			// Only the first call stamps the time, so repeated timeouts do not push back the retry
			// time.
			if (!m_settimestamp)
			{
				EnterTimeStamp = DateTime.Now;
				m_settimestamp = true;
			}
		}

		// Summary:
		//   Reset Enter Timestamp
		internal void ResetEnterTimeStamp ()
		{
			m_settimestamp = false;
			EnterTimeStamp = DateTime.MinValue;
		}
	}
}
