namespace WelraTo
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Managed side of the __PACTwareConfigDTM source interface: one event per source method,
    /// typed with the delegates the sink helper forwards to. No event provider exists, so a
    /// managed driver raises these events itself.
    /// </summary>
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __PACTwareConfigDTM_Event
    {
        event __PACTwareConfigDTM_ChangeEventHandler Change;
        event __PACTwareConfigDTM_BusyEventHandler Busy;
        event __PACTwareConfigDTM_ProtocollEventHandler Protocoll;
        event __PACTwareConfigDTM_ConnectRequestEventHandler ConnectRequest;
    }
}
