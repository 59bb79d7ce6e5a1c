using System.Collections;
using System.IO;
using LorleLor.Serialization;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    [FileVersion("T_V01")]
    public class Node
    {
        [BinSerializable(0)] public string Name;
        [BinSerializable(1)] public int Value;
        [BinSerializable(2)] public ArrayList Children = new ArrayList();
    }

    public class Holder
    {
        [BinSerializable(0)] public int Value = 1;
        [BinSerializable(1)] public ArrayList Items { get; set; }
        [BinSerializable(2)] public ArrayList Last;
    }

    public class Remark
    {
        [BinSerializable(0)] public string First;
        [BinSerializable(1)] public int Id;
        [BinSerializable(2)] public string Note;
        [BinSerializable(3)] public string Tag;
        [BinSerializable(4)] public int Count;
    }

    public class BinarySerializerTests
    {
        [Fact]
        public void ObjectGraphIsWrittenAndReadBack()
        {
            var root = new Node { Name = "plc", Value = 7 };
            root.Children.Add(new Node { Name = "program", Value = 3 });
            var stream = new MemoryStream();
            new BinarySerializer().Serialize(stream, root);
            stream.Position = 0;

            var back = (Node)new BinarySerializer().Deserialize(stream);

            Assert.Equal("plc", back.Name);
            Assert.Equal(7, back.Value);
            var child = Assert.IsType<Node>(Assert.Single(back.Children));
            Assert.Equal("program", child.Name);
            Assert.Equal(3, child.Value);
        }

        [Fact]
        public void NullMembersComeBackNullEvenAtTheEndOfTheStream()
        {
            var stream = new MemoryStream();
            new BinarySerializer().Serialize(stream, new Holder());
            stream.Position = 0;

            var back = (Holder)new BinarySerializer().Deserialize(stream);

            Assert.Null(back.Items);
            Assert.Null(back.Last);
        }

        [Fact]
        public void NullStringsComeBackNullAndTheMembersAfterThemReadRight()
        {
            var stream = new MemoryStream();
            new BinarySerializer().Serialize(stream, new Remark { Id = 7, Tag = "x", Count = 9 });
            stream.Position = 0;

            var back = (Remark)new BinarySerializer().Deserialize(stream);

            Assert.Null(back.First);
            Assert.Equal(7, back.Id);
            Assert.Null(back.Note);
            Assert.Equal("x", back.Tag);
            Assert.Equal(9, back.Count);
        }
    }
}
