using System.Collections.Generic;
using System.IO;
using System.Linq;
using global::LorleLor.Serialization;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    public class INHX32Tests
    {
        [Fact]
        public void BlocksAreWrittenAndReadBackWithTheirAddresses()
        {
            string file = Path.GetTempFileName();
            byte[] program = Enumerable.Range(0, 130).Select(i => (byte)i).ToArray();
            using (var hex = new INHX32())
            {
                hex.AddBlock(0x10000, program);
                hex.AddBlock(0x20, new byte[] { 0xAA, 0x55 });
                hex.WriteFile(file);
            }

            var read = new Dictionary<int, byte[]>();
            using (var hex = new INHX32())
            {
                Assert.True(hex.ReadFile(file));
                int address; byte[] buffer;
                while (!hex.EndOfFile())
                {
                    hex.GetBuffer(out address, out buffer);
                    read.Add(address, buffer);
                }
            }
            File.Delete(file);

            Assert.Equal(new[] { 0x20, 0x10000, 0x10040, 0x10080 }, read.Keys.ToArray());
            Assert.Equal(new byte[] { 0xAA, 0x55 }, read[0x20]);
            Assert.Equal(program, read[0x10000].Concat(read[0x10040]).Concat(read[0x10080]));
        }

        [Fact]
        public void BlocksAcrossAndUpToA64KBoundaryAndAFileEndingInALineBreakReadBack()
        {
            string file = Path.GetTempFileName();
            byte[] program = Enumerable.Range(0, 130).Select(i => (byte)i).ToArray();
            using (var hex = new INHX32())
            {
                hex.AddBlock(0xFFC0, program);
                hex.AddBlock(0x1FF80, program.Take(128).ToArray());
                hex.WriteFile(file);
            }
            File.AppendAllText(file, "\r\n");

            var read = new Dictionary<int, byte[]>();
            using (var hex = new INHX32())
            {
                Assert.True(hex.ReadFile(file));
                int min = 0, max = 0;
                Assert.True(hex.GetAddressBounds(ref min, ref max));
                Assert.Equal(0xFFC0, min);
                Assert.Equal(0x1FFFF, max);
                int address; byte[] buffer;
                while (!hex.EndOfFile())
                {
                    Assert.True(hex.GetBuffer(out address, out buffer));
                    read.Add(address, buffer);
                }
            }
            File.Delete(file);

            Assert.Equal(new[] { 0xFFC0, 0x10000, 0x10040, 0x1FF80, 0x1FFC0 }, read.Keys.ToArray());
            Assert.Equal(program, read[0xFFC0].Concat(read[0x10000]).Concat(read[0x10040]));
        }
    }
}
