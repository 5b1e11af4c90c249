using System;
using System.Collections;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Win32;
using Xunit;

public class CustomInstallerTests
{
    static readonly string Dir = Path.GetDirectoryName(new Uri(typeof(CustomInstallerTests).Assembly.CodeBase).LocalPath); // the build output, where the stand-in is
    static readonly string Log = Path.Combine(Dir, "CEAppMgr.test.log");

    static CustomInstallerTests()
    {
        // A private HKLM for the tests, and the stand-in's log where the tests read it.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Dir, "registry"));
        Environment.SetEnvironmentVariable("CEAPPMGR_LOG", Log);
    }

    // Registers the stand-in, raises the event the way installutil does, and returns the line the stand-in logged.
    static string Raise(string onEvent)
    {
        using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe"))
            key.SetValue("", Path.Combine(Dir, "CEAppMgr.exe"));
        File.Delete(Log);
        typeof(Installer).GetMethod(onEvent, BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(new CustomInstaller.CustomInstaller(), new object[] { new Hashtable() });
        string line = "";
        for (int i = 0; i < 100 && line == ""; i++)
        {
            Thread.Sleep(100);
            if (File.Exists(Log))
                line = File.ReadAllText(Log).Trim();
        }
        return line;
    }

    [Fact]
    public void AfterInstall_StartsAppManagerWithSetupIni()
    {
        Assert.Equal("\"" + Path.Combine(Path.GetDirectoryName(typeof(CustomInstaller.CustomInstaller).Assembly.Location), "Setup.ini") + "\"", Raise("OnAfterInstall"));
    }

    [Fact]
    public void AfterUninstall_StartsAppManagerWithNoArgument()
    {
        Assert.Equal("(no argument)", Raise("OnAfterUninstall"));
    }
}
