/*
 * Parameterless delegate matching Change (DispId 1) of __PACTwareConfigDTM.
 */
namespace WelraTo
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComVisible(false)]
    public delegate void __PACTwareConfigDTM_ChangeEventHandler();
}
