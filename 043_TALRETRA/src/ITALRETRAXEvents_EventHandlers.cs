/*
 * Declares the delegate types named for the ITALRETRAXEvents events. Seven take no arguments, and
 * one passes a key code by reference. Warning 1591 is suppressed so these public types need no XML
 * documentation comments.
 */
#pragma warning disable 1591

namespace TALRETRA
{
    /// <summary>
    /// ComVisible(false) keeps this delegate out of COM type export, and each declaration here
    /// repeats it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnActivateEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnClickEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnCreateEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnDblClickEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnDeactivateEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnDestroyEventHandler();

    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnFilePlayEndEventHandler();

    /// <summary>
    /// Key is passed by ref and marked In and Out, so a handler reads the incoming value and any
    /// value it assigns flows back to the caller.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(false)]
    public delegate void ITALRETRAXEvents_OnKeyPressEventHandler([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] ref short Key);
}
