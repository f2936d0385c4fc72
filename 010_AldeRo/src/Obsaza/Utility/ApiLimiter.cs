using System;
using System.Collections.Generic;
using System.Threading;

namespace Obsaza.Utility
{
    /// <summary>
    /// Keeps the calls to one endpoint under MaxCallsPerSecond: a call that would pass the limit
    /// within the last second waits until the oldest of them is a second old.
    /// </summary>
    public class ApiLimiter
    {
        private const int MaxCallsPerSecond = 10;
        private readonly Dictionary<string, Queue<DateTime>> calls = new Dictionary<string, Queue<DateTime>>();

        public void API_CheckAndWait(string endpoint)
        {
            lock (calls)
            {
                Queue<DateTime> times;
                if (!calls.TryGetValue(endpoint, out times))
                {
                    times = new Queue<DateTime>();
                    calls[endpoint] = times;
                }
                while (times.Count > 0 && (DateTime.UtcNow - times.Peek()).TotalSeconds >= 1)
                {
                    times.Dequeue();
                }
                if (times.Count >= MaxCallsPerSecond)
                {
                    TimeSpan wait = TimeSpan.FromSeconds(1) - (DateTime.UtcNow - times.Dequeue());
                    if (wait > TimeSpan.Zero)
                    {
                        Thread.Sleep(wait);
                    }
                }
                times.Enqueue(DateTime.UtcNow);
            }
        }
    }
}
