// Stand-in of the runbook host: the command line of the host runner (see Host.cs).
using System;
using System.IO;
using System.Linq;
using System.Reflection;

namespace HostRunner
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: HostRunner.exe <activity assembly> \"<display name>\" [Name=Value ...] [filter:Name:Relation=Value ...]");
                return 2;
            }
            try
            {
                var result = Host.Invoke(Assembly.LoadFrom(Path.GetFullPath(args[0])), args[1], args.Skip(2).ToArray());
                result.Print(Console.Out);
                return 0;
            }
            catch (HostException e)
            {
                Console.Error.WriteLine(e.Message);
                return 2;
            }
            catch (Exception e)
            {
                Console.Error.WriteLine("The activity failed: " + e.GetType().Name + ": " + e.Message);
                return 1;
            }
        }
    }
}
