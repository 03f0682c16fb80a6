// Stand-in for the RFID reader devices: the simulated reader program. It runs the handheld
// reader (ASCII protocol over TCP) and, in its second mode, the desk reader (eTag4 frames on a
// pseudo-terminal); both see the same tags. It takes typed
// control commands from standard input or from a file such as a FIFO (--control FILE).
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace ReaderSimulator
{
    /// <summary>
    /// Parses option pairs (--ascii, --etag4, --control) into one shared TagField and its readers,
    /// then reads command lines and hands each to Execute, which switches on the first word and
    /// turns any exception into an "error:" reply. A trailing option with no value is ignored. With
    /// --control the file is opened again after each end of input. On standard input, end of input
    /// leaves the process sleeping. "quit" exits with 0, and an unknown option exits with 2.
    /// </summary>
    public static class Program
    {
        private const string Help =
            "put UID [TEXT]     put a tag on the reader; TEXT is its data, fields separated by |\n" +
            "                   (an artifact: ACC|LOCATION|MM/dd/yyyy|AREA|TITLE|ARTIST|IDENTITY)\n" +
            "puthex UID HEX     put a tag whose memory from block 0 is HEX\n" +
            "take [UID]         take the tag (or every tag) off the reader\n" +
            "show UID           show a tag's memory\n" +
            "list               list the tags on the reader\n" +
            "barcode TEXT       scan a barcode on the handheld reader\n" +
            "trigger            pull the handheld reader's trigger\n" +
            "quit               stop the simulator";

        public static int Main(string[] args)
        {
            var field = new TagField();
            AsciiReader handheld = null;
            string control = null;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i])
                {
                    case "--ascii":
                        handheld = new AsciiReader(field, int.Parse(args[i + 1]));
                        Console.WriteLine("Handheld reader listening on 127.0.0.1:{0}", handheld.Port);
                        break;
                    case "--etag4":
                        ETag4Reader.OnPort(field, args[i + 1]);
                        Console.WriteLine("Desk reader on {0}", args[i + 1]);
                        break;
                    case "--control":
                        control = args[i + 1];
                        break;
                    default:
                        Console.Error.WriteLine("usage: ReaderSimulator [--ascii PORT] [--etag4 PTY] [--control FILE]");
                        return 2;
                }
            }

            Console.WriteLine(Help);
            while (true)
            {
                using (var input = control == null ? Console.In : new StreamReader(control))
                {
                    string line;
                    while ((line = input.ReadLine()) != null)
                    {
                        if (line.Trim() == "quit")
                        {
                            return 0;
                        }

                        Console.WriteLine(Execute(field, handheld, line));
                    }
                }

                if (control == null)
                {
                    Thread.Sleep(Timeout.Infinite);
                }
            }
        }

        /// <summary>Carries out one typed command and returns what to show.</summary>
        public static string Execute(TagField field, AsciiReader handheld, string line)
        {
            var words = line.Trim().Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
            if (words.Length == 0)
            {
                return string.Empty;
            }

            try
            {
                switch (words[0])
                {
                    case "put":
                        var tag = field.Put(words[1]);
                        if (words.Length > 2)
                        {
                            var text = words[2].Contains("|") ? string.Concat(words[2].Split('|').Select(f => f + "\t")) : words[2];
                            tag.Load(Encoding.ASCII.GetBytes(text));
                        }

                        return "on the reader: " + tag.Uid;
                    case "puthex":
                        field.Put(words[1]).Load(SimulatedTag.ParseHex(words[2]));
                        return "on the reader: " + words[1];
                    case "take":
                        field.Take(words.Length > 1 ? words[1] : null);
                        return "taken off";
                    case "show":
                        var shown = field.Find(words[1]);
                        return shown == null ? "no such tag" : shown.Dump();
                    case "list":
                        return string.Join(Environment.NewLine, field.InField.Select(t => t.Uid));
                    case "barcode":
                        handheld.ScanBarcode(line.Trim().Substring("barcode".Length).Trim());
                        return "barcode sent";
                    case "trigger":
                        handheld.PullTrigger();
                        return "trigger pulled";
                    default:
                        return Help;
                }
            }
            catch (Exception ex)
            {
                return "error: " + ex.Message;
            }
        }
    }
}
