namespace Shared
{
    /// <summary>The user's cache of the session (the compose form keeps one; it calls nothing on it).</summary>
    public class CacheManager
    {
        Tools oTools;

        public CacheManager(ref Tools roTools)
        {
            oTools = roTools;
        }
    }
}
