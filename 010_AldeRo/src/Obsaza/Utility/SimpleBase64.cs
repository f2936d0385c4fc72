using System;
using System.Text;

namespace Obsaza.Utility
{
    /// <summary>
    /// Base64 of a string's UTF-8 bytes, as the server expects for display names and find values.
    /// </summary>
    public static class SimpleBase64
    {
        public static string Encode(string text)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text));
        }

        public static string Decode(string base64)
        {
            return Encoding.UTF8.GetString(Convert.FromBase64String(base64));
        }
    }
}
