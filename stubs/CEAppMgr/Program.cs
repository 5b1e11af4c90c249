// Stand-in for CEAppMgr.exe, ActiveSync's application manager (a host program, not rebuilt).
// It only records the arguments it was started with: on standard output and as one line in a log file,
// $CEAPPMGR_LOG or else CEAppMgr.log beside this program.
// "CEAppMgr.exe --register" writes this program's path under HKLM\...\App Paths\CEAppMgr.exe instead.
using System;
using System.IO;
using Microsoft.Win32;

static class Program
{
    static void Main(string[] args)
    {
        string self = typeof(Program).Assembly.Location;
        if (args.Length == 1 && args[0] == "--register")
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe"))
                key.SetValue("", self);
            Console.WriteLine("Registered " + self);
            return;
        }
        string line = args.Length == 0 ? "(no argument)" : "\"" + string.Join("\" \"", args) + "\"";
        Console.WriteLine("CEAppMgr started with: " + line);
        string log = Environment.GetEnvironmentVariable("CEAPPMGR_LOG");
        if (string.IsNullOrEmpty(log))
            log = Path.Combine(Path.GetDirectoryName(self), "CEAppMgr.log");
        File.AppendAllText(log, line + Environment.NewLine);
    }
}
