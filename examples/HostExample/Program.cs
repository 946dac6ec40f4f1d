using System;
using System.Linq;

namespace HostExample
{
    /// <summary>
    /// Does the host program's part: creates the helpers the host loads through COM and runs the
    /// call named on the command line, e.g. `HostExample.exe ListFolders @root`.
    /// </summary>
    internal static partial class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.WriteLine("usage: HostExample CALL [ARGS...]");
                return 2;
            }
            string[] rest = args.Skip(1).ToArray();
            if (RunStorageCall(args[0], rest) || RunCloudCall(args[0], rest))
                return 0;
            Console.WriteLine("unknown call: " + args[0]);
            return 2;
        }
    }
}
