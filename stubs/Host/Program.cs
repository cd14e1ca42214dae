// The short example that does the CAD host's part for an add-in: Host.exe <addin.dll> [action ...]
using System;
using System.Linq;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length == 0) { Console.WriteLine("usage: Host.exe <addin.dll> [action ...]\n" + Host.HostRunner.Usage); return 2; }
        return Host.HostRunner.RunAddin(args[0], args.Skip(1).ToArray());
    }
}
