namespace WMsg
{
    /// <summary>Codes that Shared.Tools.GetMessage shows after a message text.</summary>
    public enum ErrMsgEnum { ENS_0000001 = 1, ENS_0000003 = 3, ENS_0000004 = 4 }
}
