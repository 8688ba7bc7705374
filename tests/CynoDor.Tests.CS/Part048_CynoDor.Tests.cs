using System;
using System.IO;
using System.Linq;
using System.Reflection;
using CynoDor.MapBasicHelper;
using Xunit;
using StandInMapInfo = global::MapInfo.Application;

namespace CynoDor.Tests
{
    /// <summary>CynoDor.MapBasicHelper (048, C#): the static calls MapBasic programs make, on the MapInfo stand-in.</summary>
    public class Part048_CynoDorTests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p048_" + Guid.NewGuid().ToString("N"));

        public Part048_CynoDorTests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        /// <summary>MapInfo is found anew (CynoDor.Gis keeps one connection for all).</summary>
        private static void NewMapInfoConnection()
        {
            typeof(CynoDor.Gis.MapInfo.Common).GetField("_Mi", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, null);
        }

        [Fact]
        public void MI_SendsTheMapBasicToMapInfo()
        {
            NewMapInfoConnection();
            StandInMapInfo.Start();
            Assert.True(MI.MIdo("Set Map Window FrontWindow() Zoom 2 Units \"km\""));
            Assert.True(MI.MIdoNoError("Close Table Kanal"));
            Assert.Equal(new[] { "Do: Set Map Window FrontWindow() Zoom 2 Units \"km\"", "Do: Close Table Kanal" },
                StandInMapInfo.Log.Where(l => !l.Contains("PROGRESSBARS")));

            // Without a running MapInfo the command is not sent: false, no exception.
            NewMapInfoConnection();
            StandInMapInfo.Stop();
            Assert.False(MI.MIdo("Close All"));
            StandInMapInfo.Start();
        }

        [Fact]
        public void MI_GetLastWriteTime_TakesTheNewestOfTheTableFiles()
        {
            var tab = Path.Combine(_dir, "Kanal.TAB");
            foreach (var ext in new[] { ".TAB", ".dat", ".map" }) File.WriteAllText(Path.ChangeExtension(tab, ext), "");
            File.SetLastWriteTime(tab, new DateTime(2024, 5, 1, 10, 0, 0));
            File.SetLastWriteTime(Path.ChangeExtension(tab, ".dat"), new DateTime(2024, 5, 1, 9, 0, 0));
            File.SetLastWriteTime(Path.ChangeExtension(tab, ".map"), new DateTime(2024, 5, 1, 11, 30, 0));
            Assert.Equal("2024-05-01 11:30", MI.GetLastWriteTime(tab, "yyyy-MM-dd HH:mm"));
            Assert.Equal("", MI.GetLastWriteTime(Path.Combine(_dir, "fehlt.tab"), null));
        }

        [Theory]
        [InlineData("Größe Äpfel", "Groesse Aepfel", "GroesseAepfel", "groesseaepfel")]
        [InlineData("", "", "", "")]
        public void Regex_ReplacesUmlauteAndBlanks(string input, string umlaute, string leer, string leerLower)
        {
            Assert.Equal(umlaute, Regex.ReplaceUmlaute(input));
            Assert.Equal(leer, Regex.ReplaceUmlauteLeer(input));
            Assert.Equal(leerLower, Regex.ReplaceUmlauteLeerLower(input));
            Assert.Equal("K_1", Regex.Replace("K 1", @"\s", "_"));
        }

        [Fact]
        public void Zip_PacksTheFilesOfADirectoryButNoArchive()
        {
            var src = Directory.CreateDirectory(Path.Combine(_dir, "src")).FullName;
            File.WriteAllText(Path.Combine(src, "a.txt"), "A");
            File.WriteAllText(Path.Combine(src, "alt.zip"), "Z");
            Directory.CreateDirectory(Path.Combine(src, "sub"));
            var zip = Path.Combine(_dir, "neu.zip");
            Zip.CreateFromDirectory(src, zip);
            var extra = Path.Combine(_dir, "b.txt");
            File.WriteAllText(extra, "B");
            Zip.AddFile(extra, zip);
            Assert.Equal(new[] { "a.txt", "b.txt" }, CynoDor.Shared.Tools.Zip.GetAllFilenames(zip).OrderBy(n => n));
        }
    }
}
