using System;
using System.IO;
using PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketch
{
    // Settings.xml as App.Main reads it: a missing file throws (Main then writes the defaults), and a
    // file that lacks a setting keeps its default (update checking on).
    public class StartSettingsTests
    {
        [Fact]
        public void SettingsLoadDefaults()
        {
            string file = Path.Combine(Path.GetTempPath(), "Settings" + Guid.NewGuid().ToString("N") + ".xml");
            Assert.Throws<FileNotFoundException>(() => ModuloSketchAppSettings.Load(file));
            File.WriteAllText(file, "<?xml version=\"1.0\"?><ModuloSketchAppSettings><LastUpdateCheck>2020-01-02T00:00:00</LastUpdateCheck></ModuloSketchAppSettings>");
            ModuloSketchAppSettings s = ModuloSketchAppSettings.Load(file);
            File.Delete(file);
            Assert.Equal(new DateTime(2020, 1, 2), s.LastUpdateCheck);
            Assert.True(s.CheckUpdate);
        }
    }
}
