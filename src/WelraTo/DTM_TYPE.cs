/*
 * Named type codes exposed to COM under a fixed GUID; apart from zero, each value is a single bit
 * from 1 to 256.
 */
namespace WelraTo
{
	using System; 
	using System.Runtime.InteropServices; 

    
	[Guid("18D667EF-B0C7-11D4-9532-0050DA5F994D")]
	public enum DTM_TYPE
	{
		ID_TYPE_NOTHING = 0,
		ID_TYPE_PARAMETER = 1,
		ID_TYPE_STATE = 2,
		/// <summary>
		/// Pairs of names share the values 2, 8 and 16, so turning such a value back into a name
		/// cannot tell which one was meant.
		/// </summary>
		ID_TYPE_DIAGNOSE = 2,
		ID_TYPE_INFO = 4,
		ID_TYPE_DESC = 8,
		ID_TYPE_DTMCONTROL = 8,
		ID_TYPE_MONITOR = 16,
		ID_TYPE_MEASURE = 16,
		ID_TYPE_SIMULATE = 32,
		ID_TYPE_ONLINE = 64,
		ID_TYPE_SERVICE = 128,
		ID_TYPE_TREND = 256
	}
}
