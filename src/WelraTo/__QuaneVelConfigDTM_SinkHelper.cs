/*
 * Receives the four __QuaneVelConfigDTM events by implementing that interface, and forwards each
 * one to the delegate held in its matching public field. An event whose field is null is silently
 * ignored. The owner assigns the fields directly after construction, and the cookie field is only
 * set here.
 */
namespace WelraTo
{
	using System;
	using System.Runtime.InteropServices; 
	[ClassInterface(ClassInterfaceType.None)]
	public sealed class __QuaneVelConfigDTM_SinkHelper  :__QuaneVelConfigDTM
	{
		/// <summary>
		/// These fields are public so that the owning code can attach or detach handlers; a null
		/// field means that event does nothing.
		/// </summary>
		public __QuaneVelConfigDTM_ConnectRequestEventHandler m_ConnectRequestDelegate;
		public __QuaneVelConfigDTM_ProtocollEventHandler m_ProtocollDelegate;
		public __QuaneVelConfigDTM_BusyEventHandler m_BusyDelegate;
		public __QuaneVelConfigDTM_ChangeEventHandler m_ChangeDelegate;
		/// <summary>
		/// In this class the cookie is only ever set to zero in the constructor.
		/// </summary>
		public int m_dwCookie; 


		/// <summary>
		/// The handler may change flag through ref, and that value goes back to the source that raised
		/// the event.
		/// </summary>
		public void ConnectRequest(ref Boolean flag)
		{
			// With no handler attached, flag goes back to the raising source unchanged.
			if (m_ConnectRequestDelegate != null)
			{
				m_ConnectRequestDelegate(ref flag);
                return;
			}
            return;
            
		}

		/// <summary>
		/// typ and data are passed to the handler exactly as received.
		/// </summary>
		public void Protocoll(int typ,String data)
		{
			if (m_ProtocollDelegate != null)
			{
				m_ProtocollDelegate(typ,data);
                return;
			}
            return;
            
		}

		public void Busy()
		{
			if (m_BusyDelegate != null)
			{
				m_BusyDelegate();
                return;
			}
            return;
            
		}

		public void Change()
		{
			if (m_ChangeDelegate != null)
			{
				m_ChangeDelegate();
                return;
			}
            return;
            
		}

		/// <summary>
		/// The constructor is internal, so only this assembly can create the helper; it starts with
		/// no handlers and a zero cookie.
		/// </summary>
		internal __QuaneVelConfigDTM_SinkHelper()
		{
			m_dwCookie =0;
			m_ConnectRequestDelegate = null;
			m_ProtocollDelegate = null;
			m_BusyDelegate = null;
			m_ChangeDelegate = null;
		}
	}
}
