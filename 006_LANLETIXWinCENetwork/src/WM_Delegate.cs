namespace LANLETIX.WinCE.Network {
    /*
    * The handler that a MsgTrap invokes for its window message
    */
    public delegate void WM_Delegate(ref Microsoft.WindowsCE.Forms.Message m);
}
