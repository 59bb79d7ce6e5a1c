using System.IO;
using global::LorleLor.Serialization;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    public class INIFileTests
    {
        [Fact]
        public void LinkerFileSymbolsAreRead()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "; linker\r\nCODE_START = 0x1000\r\n\tDATA\t= 0x8000\r\nCODE_START=0x2000\r\n\r\n");
            var ini = new INIFile();

            ini.ReadFile(file);
            File.Delete(file);

            Assert.Equal(2, ini.Symbols.Count);
            Assert.Equal("0x1000", ini.Symbols["CODE_START"]);
            Assert.Equal("0x8000", ini.Symbols["DATA"]);
        }
    }
}
