/*
 * Log accepts a string and returns without doing anything with it.
 */
using System;

namespace Obsaza.Utility
{
    class WLog
    {
        public static void Log(String LogStr)
        {
        }
    }
}
