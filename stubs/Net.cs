// Stand-in for the packet classes of Microsoft.Xna.Framework.Net, which MonoGame does not have:
// a writer and a reader over a packet buffer. With no network session here, a packet goes from a
// writer to a reader only when a reader is made from that writer.
using System.IO;

namespace Microsoft.Xna.Framework.Net
{
    public class PacketWriter : BinaryWriter
    {
        public PacketWriter()
            : base(new MemoryStream())
        {
        }

        /// <summary>
        /// The bytes written so far.
        /// </summary>
        public byte[] ToArray()
        {
            Flush();
            return ((MemoryStream)BaseStream).ToArray();
        }
    }

    public class PacketReader : BinaryReader
    {
        /// <summary>
        /// Reads the packet the writer holds, as its receiver would.
        /// </summary>
        public PacketReader(PacketWriter packet)
            : base(new MemoryStream(packet.ToArray()))
        {
        }
    }
}
