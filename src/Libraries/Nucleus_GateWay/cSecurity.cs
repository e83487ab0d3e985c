using Shared;

namespace Nucleus_GateWay
{
    /// <summary>The gateway's security calls (the send job makes one and calls nothing on it).</summary>
    public class cSecurity
    {
        Tools oTools;

        public cSecurity(ref Tools roTools)
        {
            oTools = roTools;
        }
    }
}
