using Shared;

namespace Nucleus_GateWay
{
    /// <summary>The gateway's workflow calls (the send job makes one and calls nothing on it).</summary>
    public class cWorkFlow
    {
        Tools oTools;

        public cWorkFlow(ref Tools roTools)
        {
            oTools = roTools;
        }
    }
}
