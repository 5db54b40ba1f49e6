// Example of RNMultiCommPortAdapter (with PrireVan): pings a controller and reads one of its
// tables through the request folders of the protocol converter (stubs/ProtocolConverter).
// Start: RNMultiCommPortAdapterExample.exe <converter folder> <controller> <command>
using System;
using System.IO;
using RN_MultiCommPortAdapter;

namespace RNMultiCommPortAdapterExample
{
    class Program
    {
        static int Main(string[] args)
        {
            // Missing arguments, or a non-numeric controller or command, end the run with an
            // exception before any request is made.
            string folder = args[0];
            int controller = int.Parse(args[1]);
            int command = int.Parse(args[2]);
            // The request, response, complete, dump and log folders all sit under the converter
            // folder, and the log path keeps a trailing separator.
            CyroTixAPI api = new CyroTixAPI(0, Path.Combine(folder, "req"), Path.Combine(folder, "resp"), Path.Combine(folder, "complete"),
                                            Path.Combine(folder, "dump"), 9600, 5, Path.Combine(folder, "logs") + Path.DirectorySeparatorChar, false);

            int protocolVersion = 0, controllerType = 0;
            bool bigEndian = false;
            // The ping outcome is only printed; a failed ping does not stop the table read.
            bool answered = api.Ping(controller, ref protocolVersion, ref controllerType, ref bigEndian);
            Console.WriteLine("Ping controller {0}: {1}, type {2}, protocol version {3}", controller, answered, controllerType, protocolVersion);

            byte[] size = new byte[4];
            if (!api.GetCommandSize(ref size, controller, command, 0, 0))
            {
                Console.WriteLine("Command {0}: no size ({1})", command, api.result.result.sErrDescription);
                return 1;
            }
            // The four size bytes are read in the machine's byte order. On little-endian hardware,
            // 00-01-00-00 gives 256.
            int tableSize = BitConverter.ToInt32(size, 0);
            byte[] table = new byte[tableSize];
            if (!api.ReadMessage(ref table, controller, command, tableSize, 0, 1))
            {
                Console.WriteLine("Command {0}: not read ({1})", command, api.result.result.sErrDescription);
                return 1;
            }
            // BitConverter.ToString prints the table as hyphen-separated hex pairs such as 0A-FF.
            // Exit code 0 means both calls succeeded, and 1 means one of them failed.
            Console.WriteLine("Command {0}, {1} bytes: {2}", command, tableSize, BitConverter.ToString(table));
            return 0;
        }
    }
}
