using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using Xunit;

namespace Embedded.Tests.LocalAgent
{
    // The agent runs as its own process from a temporary folder. Mono names another process after
    // its binary, so agent and runtime start from copies of mono named SelriVo.LocalAgent and SelriVo.
    public class LocalAgentTests : IDisposable
    {
        // By name, as 010's assembly still holds a second StartUpConfiguration.
        static readonly Assembly Agent = Assembly.Load("SelriVo.LocalAgent");
        readonly string dir = Path.Combine(Path.GetTempPath(), "agent-" + Guid.NewGuid().ToString("N"));

        public LocalAgentTests()
        {
            Directory.CreateDirectory(dir);
            File.Copy(Agent.Location, Path.Combine(dir, "SelriVo.LocalAgent.exe"));
            File.Copy("/proc/self/exe", Path.Combine(dir, "SelriVo.LocalAgent"));
            Process.Start("chmod", "+x \"" + Path.Combine(dir, "SelriVo.LocalAgent") + "\"").WaitForExit();
        }

        public void Dispose()
        {
            foreach (var p in Running())
                p.Kill();
            Thread.Sleep(500);
            Directory.Delete(dir, true);
        }

        Process[] Running()
        {
            return Process.GetProcesses().Where(p => CommandLine(p.Id).Contains(dir)).ToArray();
        }

        static string CommandLine(int pid)
        {
            try { return File.ReadAllText("/proc/" + pid + "/cmdline"); } catch { return ""; }
        }

        void WriteStartup(string reboot)
        {
            File.WriteAllText(Path.Combine(dir, "startup.xml"), "<?xml version=\"1.0\"?><StartUpConfiguration><Autologin>true</Autologin>" +
                "<Reboot>" + reboot + "</Reboot><TouchScreen>true</TouchScreen><OpenSynoptic>true</OpenSynoptic>" +
                "<StartLocalAgent>false</StartLocalAgent><Language>en-US</Language></StartUpConfiguration>");
        }

        Process Start(string binary, string assembly)
        {
            var info = new ProcessStartInfo(Path.Combine(dir, binary), assembly) { WorkingDirectory = dir, UseShellExecute = false };
            info.EnvironmentVariables["MONO_IOMAP"] = "all";
            return Process.Start(info);
        }

        [Fact]
        public void StartupXmlIsRead()
        {
            WriteStartup("EVERYWEEK 04:30 ON:SUNDAY");

            dynamic c = Agent.GetType("SelriVo.Serialization.StartUpConfiguration").GetMethod("Load").Invoke(null, new object[] { dir + "\\startup.xml" });

            Assert.True(c.Autologin && c.TouchScreen && c.OpenSynoptic);
            Assert.False(c.StartLocalAgent);
            Assert.Equal("EVERYWEEK 04:30 ON:SUNDAY", c.Reboot);
            Assert.Equal("en-US", c.Language);
        }

        [Fact]
        public void RebootScheduleGivesTheNextRestart()
        {
            var calc = Agent.GetType("SelriVo.LocalAgent.Program")
                .GetMethod("CalcNextRestart", BindingFlags.NonPublic | BindingFlags.Static);
            Func<string, DateTime> next = s => (DateTime)calc.Invoke(null, new object[] { s });
            DateTime now = DateTime.Now;

            DateTime daily = next("EVERYDAY 03:00");
            Assert.Equal(new TimeSpan(3, 0, 0), daily.TimeOfDay);
            Assert.InRange(daily, now, now.AddDays(1));
            Assert.InRange(next("everyminutes 30"), now.AddMinutes(29), now.AddMinutes(31));
            Assert.Equal(now.Date.AddDays(2).AddHours(3), next("EVERYTWODAYS 03:00"));
            DateTime weekly = next("EVERYWEEK 03:00 ON:MONDAY");
            Assert.Equal(DayOfWeek.Monday, weekly.DayOfWeek);
            Assert.InRange(weekly, now.Date.AddDays(1), now.Date.AddDays(8));
            Assert.Equal(DateTime.MinValue, next("EVERYDAY"));
            Assert.Equal(DateTime.MinValue, next("EVERYWEEK 03:00 ON:HOLIDAY"));
        }

        [Fact]
        public void AgentEndsWhenStartupXmlIsMissingOrBroken()
        {
            Assert.True(Start("SelriVo.LocalAgent", "SelriVo.LocalAgent.exe").WaitForExit(30000));
            File.WriteAllText(Path.Combine(dir, "startup.xml"), "<StartUpConfiguration><Reboot>");
            Assert.True(Start("SelriVo.LocalAgent", "SelriVo.LocalAgent.exe").WaitForExit(30000));
        }

        [Fact]
        public void SecondAgentIsRefused()
        {
            WriteStartup("EVERYDAY 03:00");
            var first = Start("SelriVo.LocalAgent", "SelriVo.LocalAgent.exe");
            Thread.Sleep(1000);

            Assert.True(Start("SelriVo.LocalAgent", "SelriVo.LocalAgent.exe").WaitForExit(30000));
            Assert.False(first.HasExited);
        }

        [Fact]
        public void RuntimeIsRestartedWhenItsTimeComes()
        {
            WriteStartup("EVERYMINUTES 0");
            string stub = Path.Combine(Path.GetDirectoryName(Agent.Location), "../../../../../stubs/SelriVo/SelriVo.cs");
            var options = new CompilerParameters(new[] { "System.dll", "System.Windows.Forms.dll" }, Path.Combine(dir, "SelriVo.exe")) { GenerateExecutable = true };
            Assert.Empty(new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromFile(options, stub).Errors);
            File.Copy(Path.Combine(dir, "SelriVo.LocalAgent"), Path.Combine(dir, "SelriVo"));
            var runtime = Start("SelriVo", "SelriVo.exe");
            Thread.Sleep(1000);

            Start("SelriVo.LocalAgent", "SelriVo.LocalAgent.exe");

            Assert.True(runtime.WaitForExit(30000));
            for (int i = 0; i < 60 && !Running().Any(p => CommandLine(p.Id).Contains("SelriVo.exe")); i++)
                Thread.Sleep(500);
            Assert.Contains(Running(), p => CommandLine(p.Id).Contains("SelriVo.exe"));
        }
    }
}
