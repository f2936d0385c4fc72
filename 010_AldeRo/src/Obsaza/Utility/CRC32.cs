/*
 * Builds a 256-entry lookup table once, when the class is first loaded, and then folds each input
 * byte through that table to produce the checksum.
 */
namespace Obsaza.Utility
{
    /// <summary>CRC-32 (IEEE 802.3, reflected polynomial 0xEDB88320) of a byte array.</summary>
    public static class CRC32
    {
        private static readonly uint[] Table = MakeTable();

        private static uint[] MakeTable()
        {
            uint[] t = new uint[256];
            for (uint n = 0; n < 256; n++)
            {
                uint c = n;
                for (int k = 0; k < 8; k++)
                {
                    c = (c & 1) != 0 ? 0xEDB88320u ^ (c >> 1) : c >> 1;
                }
                t[n] = c;
            }
            return t;
        }

        public static uint CalcCRC32Byte(byte[] data)
        {
            // The register starts as all ones and is inverted on return, so an empty array gives
            // 0.
            uint crc = 0xFFFFFFFFu;
            foreach (byte b in data)
            {
                crc = Table[(crc ^ b) & 0xFF] ^ (crc >> 8);
            }
            return crc ^ 0xFFFFFFFFu;
        }
    }
}
