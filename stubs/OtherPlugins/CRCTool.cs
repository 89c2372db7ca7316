// Stand-in for Communication.IO.Tools.CRCTool, an outside CRC library the add-in links against:
// only the members the add-in calls; the CRC-32 itself is System.IO.Hashing's.
namespace Communication.IO.Tools
{
    public class CRCTool
    {
        public enum CRCCode { CRC32 }

        /// <summary>Chooses the checksum; CRC-32 is the only one the add-in asks for.</summary>
        public void Init(CRCCode code)
        {
        }

        /// <summary>The standard CRC-32 (as in zip files) of the whole buffer.</summary>
        public ulong crctablefast(byte[] data)
        {
            return System.IO.Hashing.Crc32.HashToUInt32(data);
        }
    }
}
