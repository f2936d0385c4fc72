using System;

namespace WebStorage.OmniStore.CloudException
{
    /// <summary>Thrown by the cloud API helpers when an argument cannot be sent as given.</summary>
    public class IllegalArgumentException : Exception
    {
        public IllegalArgumentException(string message) : base(message)
        {
        }
    }
}
