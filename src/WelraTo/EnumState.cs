/*
 * State codes exposed to COM under a fixed GUID, running from -1 through consecutive values 0 to
 * 8.
 */
namespace WelraTo
{
	using System; 
	using System.Runtime.InteropServices; 

    
	[Guid("DF42B328-62F8-11D4-9515-0050DA5F994D")]
	public enum EnumState
	{
		/// <summary>
		/// This value is negative, so it stays apart from OK, which is zero and therefore the
		/// enum's default value.
		/// </summary>
		ID_STATE_NOTHING = -1,
		ID_STATE_OK = 0,
		ID_STATE_SIMULATE = 1,
		ID_STATE_ERROR = 2,
		ID_STATE_PROJ_ERROR = 3,
		ID_STATE_SERVICE = 4,
		ID_STATE_ONLINE = 5,
		ID_STATE_SELFTEST = 6,
		ID_STATE_CAPTION_CHANGE = 7,
		ID_STATE_CHILD_CHANGE = 8
	}
}
