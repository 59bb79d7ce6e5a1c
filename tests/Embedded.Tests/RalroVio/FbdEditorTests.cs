using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using RalroVio.Controls;
using Xunit;

namespace Embedded.Tests.RalroVio
{
    public class FbdEditorTests
    {
        // The editor as a user drives it: drops, mouse and keys, given in diagram coordinates.
        class Editor : FBD
        {
            Point Client(Point p)
            {
                var inside = (Rectangle)typeof(FBD).GetField("m_insideRectangle", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this);
                return new Point(5 + inside.Left + AutoScrollPosition.X + p.X, 5 + inside.Top + AutoScrollPosition.Y + p.Y);
            }
            public void Drop(Diagram d, Point at)
            {
                var data = new DataObject();
                data.SetData(typeof(Diagram), d);
                Point s = PointToScreen(Client(at));
                OnDragOver(new DragEventArgs(data, 0, s.X, s.Y, DragDropEffects.Copy, DragDropEffects.None));
                OnDragDrop(new DragEventArgs(data, 0, s.X, s.Y, DragDropEffects.Copy, DragDropEffects.Copy));
            }
            public void Click(Point at)
            {
                Point c = Client(at);
                OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, c.X, c.Y, 0));
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, c.X, c.Y, 0));
                OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, c.X, c.Y, 0));
            }
            public void Key(Keys k) { OnKeyDown(new KeyEventArgs(k)); }
        }

        static Diagram OneBlock(string name, params Pin[] pins)
        {
            var d = new Diagram();
            d.AddBlock(name, Drawable.BlockShapes.Box_3x3, Point.Empty, new ArrayList(pins), null, 0, true);
            return d;
        }

        [Fact]
        public void EditorPlacesConnectsSelectsAndDeletesBlocks()
        {
            using (var form = new Form { Size = new Size(800, 600) })
            {
                var fbd = new Editor { Dock = DockStyle.Fill };
                form.Controls.Add(fbd);
                form.Show();
                fbd.Refresh();

                fbd.Drop(OneBlock("SRC", new Pin("Y", Pin.Types.INT, true, 1, 2, Pin.PinType.NORMAL)), new Point(90, 90));
                fbd.Drop(OneBlock("DST", new Pin("X", Pin.Types.INT, false, 1, 0, Pin.PinType.NORMAL)), new Point(270, 90));
                Assert.Equal(2, fbd.Diagram.Blocks.Count);
                var src = (Block)fbd.Diagram.Blocks[0];
                var dst = (Block)fbd.Diagram.Blocks[1];
                Assert.Equal(new Point(90, 90), src.RectangleWithPin.Location);   // its outline with pins starts at the drop point

                // wire the output pin Y to the input pin X
                fbd.Operation = FBD.Operations.Connect;
                Pin y = (Pin)src.Pins[0], x = (Pin)dst.Pins[0];
                fbd.Click(Center(y));
                fbd.Click(Center(x));
                Assert.Single(fbd.Diagram.Connections);
                Assert.True(x.Connected);
                Assert.Same(y, ((Connection)fbd.Diagram.Connections[0]).FindStartPin);

                // select the destination block with a click and delete it: its wire goes too
                fbd.Operation = FBD.Operations.Move;
                fbd.Click(Center(dst.Rectangle));
                // a right click's menu, with nothing on the clipboard: delete on, paste off
                typeof(FBD).GetMethod("MenuControl", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(fbd, null);
                Assert.False(((MenuItem)typeof(FBD).GetField("m_mnuPaste", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(fbd)).Enabled);
                fbd.Key(Keys.Delete);
                Assert.Same(src, Assert.Single(fbd.Diagram.Blocks));
                Assert.Empty(fbd.Diagram.Connections);
                Assert.False(y.Connected);
            }
        }

        static Point Center(Pin p) { return Center(p.Rectangle); }
        static Point Center(Rectangle r) { return new Point(r.X + r.Width / 2, r.Y + r.Height / 2); }

        [Fact]
        public void DiagramSavesAndLoadsOverALargerFile()
        {
            string file = Path.GetTempFileName();
            try
            {
                var big = OneBlock("BIG", new Pin("Y", Pin.Types.INT, true, 1, 2, Pin.PinType.NORMAL));
                for (int i = 0; i < 20; i++)
                    big.AddBlock("B" + i, Drawable.BlockShapes.Box_3x3, new Point(i * 90, 0), new ArrayList(), null, 0, true);
                big.Save(file);

                var small = OneBlock("ADD1", new Pin("IN", Pin.Types.FLOAT, false, 1, 0, Pin.PinType.NEGATE));
                small.Save(file);
                var bytes = new MemoryStream();
                new global::LorleLor.Serialization.BinarySerializer().Serialize(bytes, small);
                Assert.Equal(bytes.Length, new FileInfo(file).Length);   // no stale tail of the bigger diagram
                var back = Diagram.Load(file);
                back.CompleteDeserialize();

                var b = (Block)Assert.Single(back.Blocks);
                Assert.Equal("ADD1", b.Name);
                var pin = (Pin)Assert.Single(b.Pins);
                Assert.Equal(Pin.Types.FLOAT, pin.Type);
                Assert.Equal(Pin.PinType.NEGATE, pin.Shape);
                Assert.Same(b, pin.Parent);

                File.Delete(file);
                Assert.ThrowsAny<IOException>(() => Diagram.Load(file));
                Assert.False(File.Exists(file));
            }
            finally { File.Delete(file); }
        }
    }
}
