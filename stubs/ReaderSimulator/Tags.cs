// Stand-in for the RFID reader devices: the ISO 15693 tags the simulated reader holds in memory
// (UID, 4-byte blocks, blank memory FF) and the commands typed to control it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace ReaderSimulator
{
    /// <summary>
    /// Keeps each tag as an array of BlocksPerTag four-byte blocks (64 by default, so 256 bytes),
    /// blank as FF. TagField remembers every UID ever put, so a tag taken off and put back keeps
    /// its memory. UIDs are upper-cased on each lookup. Load writes from block 0 and zero-fills the
    /// rest of its last block, so 5 bytes fill bytes 0–7 with three zeros.
    /// </summary>
    public class SimulatedTag
    {
        public const int BlockSize = 4;

        public SimulatedTag(string uid, int blocks)
        {
            Uid = uid.ToUpperInvariant();
            Memory = Enumerable.Repeat((byte)0xFF, blocks * BlockSize).ToArray();
        }

        /// <summary>16 hex digits, most significant byte (E0) first.</summary>
        public string Uid { get; private set; }

        public byte[] Memory { get; private set; }

        public int Blocks
        {
            get { return Memory.Length / BlockSize; }
        }

        /// <summary>Puts the data at block 0, zero-padding the last block; the rest stays as it was.</summary>
        public void Load(byte[] data)
        {
            if (data.Length > Memory.Length)
            {
                throw new ArgumentException("The data does not fit on the tag");
            }

            var padded = (data.Length + BlockSize - 1) / BlockSize * BlockSize;
            for (int i = 0; i < padded; i++)
            {
                Memory[i] = i < data.Length ? data[i] : (byte)0;
            }
        }

        public byte[] ReadBlock(int block)
        {
            return Memory.Skip(block * BlockSize).Take(BlockSize).ToArray();
        }

        public void WriteBlock(int block, byte[] data)
        {
            Array.Copy(data, 0, Memory, block * BlockSize, BlockSize);
        }

        public string Dump()
        {
            var text = new StringBuilder();
            for (int block = 0; block < Blocks; block++)
            {
                var bytes = ReadBlock(block);
                text.AppendFormat("{0:D3}: {1}  {2}", block, Hex(bytes), new string(bytes.Select(b => b >= 32 && b < 127 ? (char)b : '.').ToArray()));
                text.AppendLine();
                if (bytes.All(b => b == 0xFF) && Memory.Skip((block + 1) * BlockSize).All(b => b == 0xFF))
                {
                    text.AppendLine("     (FF to the end)");
                    break;
                }
            }

            return text.ToString();
        }

        public static string Hex(IEnumerable<byte> bytes)
        {
            return string.Concat(bytes.Select(b => b.ToString("X2", CultureInfo.InvariantCulture)));
        }

        public static byte[] ParseHex(string hex)
        {
            var bytes = new byte[hex.Length / 2];
            for (int i = 0; i < bytes.Length; i++)
            {
                bytes[i] = byte.Parse(hex.Substring(i * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
            }

            return bytes;
        }
    }

    /// <summary>The tags on the reader, kept across connections; shared by both reader modes.</summary>
    public class TagField
    {
        private readonly List<SimulatedTag> tags = new List<SimulatedTag>();
        private readonly Dictionary<string, SimulatedTag> known = new Dictionary<string, SimulatedTag>();

        public int BlocksPerTag { get; set; } = 64;

        public IList<SimulatedTag> InField
        {
            get { lock (tags) { return tags.ToList(); } }
        }

        /// <summary>Puts a tag on the reader; a tag seen before comes back with its memory.</summary>
        public SimulatedTag Put(string uid)
        {
            lock (tags)
            {
                uid = uid.ToUpperInvariant();
                SimulatedTag tag;
                if (!known.TryGetValue(uid, out tag))
                {
                    tag = new SimulatedTag(uid, BlocksPerTag);
                    known.Add(uid, tag);
                }

                if (!tags.Contains(tag))
                {
                    tags.Add(tag);
                }

                return tag;
            }
        }

        public void Take(string uid)
        {
            lock (tags)
            {
                tags.RemoveAll(t => uid == null || t.Uid == uid.ToUpperInvariant());
            }
        }

        public SimulatedTag Find(string uid)
        {
            lock (tags)
            {
                SimulatedTag tag;
                return known.TryGetValue(uid.ToUpperInvariant(), out tag) ? tag : null;
            }
        }

        public SimulatedTag First
        {
            get { lock (tags) { return tags.FirstOrDefault(); } }
        }
    }
}
