// Stand-in for the desk RFID reader (eTag4): answers its binary frames on a serial line, here the
// far end of a pseudo-terminal pair. A frame is 01, the frame's length (2 bytes, low first), the
// device byte 10, flags, the command, its data, then a check byte (the XOR of all bytes before
// it) and that byte inverted. Replies carry flags 00, or an error class with the code as data.
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace ReaderSimulator
{
    public class ETag4Reader : IDisposable
    {
        private const byte Stx = 0x01;
        private const byte Device = 0x10;
        private const byte TagError = 0x01;
        private const byte ReaderError = 0x02;

        private readonly TagField field;
        private readonly Stream line;
        private volatile bool stopped;

        public ETag4Reader(TagField field, Stream line)
        {
            this.field = field;
            this.line = line;
            new Thread(Serve) { IsBackground = true, Name = "ETag4Reader" }.Start();
        }

        /// <summary>Delay before an inventory reply, since the host polls without pause.</summary>
        public int InventoryDelayMs { get; set; } = 50;

        public static ETag4Reader OnPort(TagField field, string path)
        {
            return new ETag4Reader(field, new FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1));
        }

        /// <summary>A frame with its length and check bytes.</summary>
        public static byte[] Frame(byte flags, byte command, byte[] data)
        {
            var frame = new byte[8 + data.Length];
            frame[0] = Stx;
            frame[1] = (byte)(frame.Length & 0xFF);
            frame[2] = (byte)(frame.Length >> 8);
            frame[3] = Device;
            frame[4] = flags;
            frame[5] = command;
            data.CopyTo(frame, 6);
            byte check = 0;
            for (int i = 0; i < frame.Length - 2; i++)
            {
                check ^= frame[i];
            }

            frame[frame.Length - 2] = check;
            frame[frame.Length - 1] = (byte)(check ^ 0xFF);
            return frame;
        }

        /// <summary>The reply frame to one request frame.</summary>
        public byte[] Answer(byte[] request)
        {
            var flags = request[4];
            var command = request[5];
            var parameters = request.Skip(6).Take(request.Length - 8).ToArray();
            switch (command)
            {
                case 0xEB: // reader information: serial number, product, firmware x 100
                    return Frame(0, command, Encoding.ASCII.GetBytes("SIM00001").Concat(new byte[] { 0x34, 0x12, 0x36, 0x01 }).ToArray());
                case 0xE7: // setup: both mode bytes 0, 38400 baud, no AFI, no encryption
                    return Frame(0, command, new byte[] { 0, 0, 2, 0, 0 });
                case 0x01: // inventory: a big-endian count, then each UID least significant byte first
                    Thread.Sleep(InventoryDelayMs);
                    var tags = field.InField;
                    var data = new[] { (byte)(tags.Count >> 8), (byte)tags.Count }.Concat(tags.SelectMany(t => SimulatedTag.ParseHex(t.Uid).Reverse())).ToArray();
                    return Frame(0, command, data);
                case 0x23:
                case 0x24:
                    return AnswerBlocks(flags, command, parameters);
                default:
                    return Frame(ReaderError, command, new byte[] { 0x01 });
            }
        }

        public void Dispose()
        {
            stopped = true;
            line.Dispose();
        }

        /// <summary>Read (23) or write (24) multiple blocks: [UID when addressed] start, count, data.</summary>
        private byte[] AnswerBlocks(byte flags, byte command, byte[] parameters)
        {
            var addressed = (flags & 0x10) != 0;
            var at = addressed ? 8 : 0;
            if (parameters.Length < at + 2)
            {
                return Frame(ReaderError, command, new byte[] { 0x02 });
            }

            var tag = addressed
                ? field.InField.FirstOrDefault(t => t.Uid == SimulatedTag.Hex(parameters.Take(8).Reverse()))
                : field.First;
            int start = parameters[at], count = parameters[at + 1];
            if (tag == null)
            {
                return Frame(TagError, command, new byte[] { 0x0F });
            }

            if (start + count > tag.Blocks)
            {
                return Frame(TagError, command, new byte[] { 0x10 });
            }

            if (command == 0x23)
            {
                var data = new[] { (byte)(count >> 8), (byte)count }.Concat(Enumerable.Range(start, count).SelectMany(b => new byte[] { 0 }.Concat(tag.ReadBlock(b)))).ToArray();
                return Frame(0, command, data);
            }

            var blocks = parameters.Skip(at + 2).ToArray();
            for (int i = 0; i < count && (i + 1) * SimulatedTag.BlockSize <= blocks.Length; i++)
            {
                tag.WriteBlock(start + i, blocks.Skip(i * SimulatedTag.BlockSize).Take(SimulatedTag.BlockSize).ToArray());
            }

            return Frame(0, command, new byte[] { 0 });
        }

        private void Serve()
        {
            var pending = new MemoryStream();
            var chunk = new byte[512];
            while (!stopped)
            {
                int read;
                try
                {
                    read = line.Read(chunk, 0, chunk.Length);
                }
                catch (Exception)
                {
                    if (stopped)
                    {
                        return;
                    }

                    Thread.Sleep(100);
                    continue;
                }

                if (read <= 0)
                {
                    Thread.Sleep(20);
                    continue;
                }

                pending.Write(chunk, 0, read);
                var buffer = pending.ToArray();
                var used = 0;
                while (true)
                {
                    while (used < buffer.Length && buffer[used] != Stx)
                    {
                        used++;
                    }

                    if (buffer.Length - used < 3)
                    {
                        break;
                    }

                    var length = buffer[used + 1] | (buffer[used + 2] << 8);
                    if (length < 8)
                    {
                        used++;
                        continue;
                    }

                    if (buffer.Length - used < length)
                    {
                        break;
                    }

                    var request = buffer.Skip(used).Take(length).ToArray();
                    used += length;
                    var reply = Answer(request);
                    if (request[5] != 0x01)
                    {
                        Log("> " + SimulatedTag.Hex(request));
                        Log("< " + SimulatedTag.Hex(reply));
                    }

                    line.Write(reply, 0, reply.Length);
                    line.Flush();
                }

                pending = new MemoryStream();
                pending.Write(buffer, used, buffer.Length - used);
            }
        }

        private static void Log(string text)
        {
            Console.WriteLine("[desk reader] " + text);
        }
    }
}
