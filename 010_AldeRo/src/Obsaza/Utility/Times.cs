using System;

namespace Obsaza.Utility
{
    /// <summary>Timestamps for attribute tags: the same milliseconds that webUpload sends.</summary>
    public static class Times
    {
        public static double GetTimestamp(DateTime now)
        {
            return webUpload.GetTimestamp(now);
        }
    }
}
