using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DataLoggers;
using Xunit;

namespace Embedded.Tests.DataLoggers
{
    // The simulator holds 1000 samples 30 s apart, 01/01/2009 13:00:00 to 21:19:30; sample j reads
    // CH0 = (50 + j) % 256 and CH1 = 60. Reading the last hour gives its last 121 samples.
    public class UIDataLoggerTests
    {
        const float Last = 999 * 30000f, LastHour = 120 * 30000f;

        [Fact]
        public void ReadsTheRingBufferAndDrawsItOnTheChart()
        {
            var dl = Window.SimulatorLogger();
            dl.TrackDescriptors[1].Formula = "Me / 2";
            using (var w = new Window(new SimulatorCom(), dl))
            {
                w.Until(() => w.Chart.Tracks.Count == 4 && w.Track(0).Samples() == 1000);

                Assert.Equal(new DateTime(2009, 1, 1, 13, 0, 0), w.Chart.StartDate);
                Assert.Equal(new PointF(0, 50), w.Track(0)[0]);
                Assert.Equal(new PointF(Last, 25), w.Track(0)[999]);
                Assert.Equal(30, w.Track(1)[500].Y);   // CH1 through its formula
                Assert.Equal(1, w.Track(2).Axis);
                Assert.Equal(1000, w.Rows);

                var image = new Bitmap(w.Chart.Width, w.Chart.Height);
                w.Chart.DrawToBitmap(image, new Rectangle(Point.Empty, image.Size));
                int yellow = 0;
                for (int x = 0; x < image.Width; x++)
                    for (int y = 0; y < image.Height; y++)
                        if (image.GetPixel(x, y).ToArgb() == Color.Yellow.ToArgb()) yellow++;
                Assert.True(yellow > 100, "CH0 is drawn");
            }
        }

        [Fact]
        public void ZoomsAndScrollsTheChart()
        {
            var plc = new SimulatorCom();
            using (var w = new Window(plc, minutes: 60))
            {
                w.Until(() => w.Chart.Tracks.Count == 4 && w.Track(0).Samples() == 121);
                Chart c = w.Chart;

                w.Click("tlbZoom");
                w.Drag(0.25f, 0.1f, 0.75f, 0.9f);
                Assert.InRange(c.XminValue, LastHour * 0.2f, LastHour * 0.3f);
                Assert.InRange(c.XmaxValue, LastHour * 0.7f, LastHour * 0.8f);

                w.Click("tlbPan");
                Assert.Equal(0, c.XminValue);
                Assert.Equal(LastHour, c.XmaxValue);

                // autoscale off: new samples scroll the window and keep its width
                w.Click("tlbAutoScaleX");
                plc.Sample(); plc.Sample(); plc.Sample();
                w.Until(() => w.Track(0).Samples() == 124);
                Assert.Equal(LastHour + 90000, c.XmaxValue);
                Assert.Equal(90000, c.XminValue);
            }
        }

        [Fact]
        public void SavesTheGraphAndLoadsItBackOntoTheChart()
        {
            // The file dialogs open on a folder of the test's own (ChartPath): Mono's dialog deadlocks closing
            // while it makes thumbnails of the pictures in the folder it lists.
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "dataloggers-" + Guid.NewGuid().ToString("N"))).FullName;
            string file = Path.Combine(dir, "test.grp");
            using (var w = new Window(new SimulatorCom(), minutes: 60))
            {
                w.Until(() => w.Chart.Tracks.Count == 4 && w.Track(0).Samples() == 121);
                Track saved = w.Track(0);
                w.Form.ChartPath = dir;
                w.FileName = file;

                w.Click("tlbSave");
                w.Until(() => File.Exists(file) && w.Dialogs.Count == 2);
                w.Click("tlbReset");
                w.Until(() => w.Track(0).Samples() == 0);
                w.Click("tlbLoad");
                w.Until(() => w.Dialogs.Count == 5);

                Assert.Equal(4, w.Chart.Tracks.Count);
                Assert.NotSame(saved, w.Track(0));
                Assert.Equal("CH0", w.Track(0).Name);
                Assert.Equal(121, w.Track(0).Samples());
                Assert.Equal(new PointF(LastHour, 25), w.Track(0)[120]);
                Assert.Equal(new DateTime(2009, 1, 1, 20, 19, 30), w.Chart.StartDate);
            }
        }

        [Fact]
        public void ReadsTheChosenTimeSpanAndFiltersTheRecords()
        {
            using (var w = new Window(new SimulatorCom(), minutes: 60))
            {
                // the last hour: 20:19:30 to 21:19:30
                w.Until(() => w.Chart.Tracks.Count == 4 && w.Track(0).Samples() == 121 && w.Rows == 121);
                Assert.Equal(new DateTime(2009, 1, 1, 20, 19, 30), w.Chart.StartDate);
                Assert.Equal(new PointF(0, (50 + 879) % 256), w.Track(0)[0]);

                var filter = w.Get<ComboBox>("cmbFilter");
                filter.SelectedIndex = 2;   // power states only
                Assert.Equal(0, w.Rows);
                filter.SelectedIndex = 1;   // samples only
                Assert.Equal(121, w.Rows);
            }
        }

        // A PLC memory of 20 records (size) of 9 bytes from address 4 (type, 3-byte counter time, SHORT,
        // INT), index word at 0; 30 records (written) were written, so the ring has wrapped and slot 10 is
        // the oldest. Record k: time 1000 k, SHORT 100 + k, INT -k. Reads holds the length of each read.
        class Memory : IDataLoggerCom
        {
            public readonly byte[] Bytes;
            public readonly List<int> Reads = new List<int>();
            public Memory(int size = 20, int written = 30)
            {
                Bytes = new byte[4 + size * 9];
                for (int k = 0; k < written; k++)
                {
                    int a = 4 + k % size * 9;
                    Bytes[a] = 0xA0;
                    Array.Copy(BitConverter.GetBytes(1000 * k), 0, Bytes, a + 1, 3);
                    Array.Copy(BitConverter.GetBytes((short)(100 + k)), 0, Bytes, a + 4, 2);
                    Array.Copy(BitConverter.GetBytes(-k), 0, Bytes, a + 6, 3);
                }
                Array.Copy(BitConverter.GetBytes(4 + written % size * 9), 0, Bytes, 0, 3);
            }
            public bool Read(int code, int address, int len, out byte[] buffer)
            {
                lock (Reads)
                {
                    Reads.Add(len);
                    buffer = new byte[len];
                    Array.Copy(Bytes, address, buffer, 0, len);
                }
                return true;
            }
        }

        [Fact]
        public void ReadsALoggerWithCounterTimeAndThreeByteFields()
        {
            var dl = new DataLogger(false, Window.Tracks("SHORT", "INT"));
            dl.IndexAddress = 0;
            dl.DataAddress = 4;
            dl.Size = 20;
            using (var w = new Window(new Memory(), dl))
            {
                w.Until(() => w.Chart.Tracks.Count == 2 && w.Track(0).Samples() == 20);
                Assert.Equal(new PointF(10000, 110), w.Track(0)[0]);
                Assert.Equal(new PointF(29000, -29), w.Track(1)[19]);
                Assert.Equal(20, w.Rows);
            }
        }

        [Fact]
        public void ReadsOnlyTheSampleWindowWhereItWrapsPastTheEndOfMemory()
        {
            // 40 slots, 70 records: the write index is slot 30 and the window of 20 samples after
            // it runs from slot 29 to the end and on from slot 0 to slot 10.
            var dl = new DataLogger(false, Window.Tracks("SHORT", "INT"));
            dl.IndexAddress = 0;
            dl.DataAddress = 4;
            dl.Size = 40;
            var plc = new Memory(40, 70);
            using (var w = new Window(plc, dl))
            {
                w.Until(() => w.Chart.Tracks.Count == 2 && w.Track(0).Samples() == 40);
                Assert.Equal(new PointF(30000, 130), w.Track(0)[0]);
                Assert.Equal(new PointF(69000, -69), w.Track(1)[39]);
                lock (plc.Reads)
                    Assert.Equal(new[] { 4, 11 * 9, 11 * 9 }, plc.Reads.Take(3));
            }
        }

        [Fact]
        public void ReadsEachRecordOnceWhenTheIndexPointsAtTheFirstSlot()
        {
            // 40 slots, 80 records: the newest record is in the last slot and the write index is
            // slot 0, the oldest record.
            var dl = new DataLogger(false, Window.Tracks("SHORT", "INT"));
            dl.IndexAddress = 0;
            dl.DataAddress = 4;
            dl.Size = 40;
            var plc = new Memory(40, 80);
            using (var w = new Window(plc, dl))
            {
                w.Until(() => w.Chart.Tracks.Count == 2 && w.Track(0).Samples() >= 40);
                // past the bulk read and into the real-time polling
                w.Until(() => { lock (plc.Reads) return plc.Reads.Count >= 7; });
                Assert.Equal(40, w.Track(0).Samples());
                Assert.Equal(new PointF(40000, 140), w.Track(0)[0]);
                Assert.Equal(new PointF(79000, -79), w.Track(1)[39]);
                Assert.Equal(40, w.Rows);
            }
        }

        [Fact]
        public void KeepsReadingNewRecordsWhenTheNewestOnesRunToTheEndOfMemory()
        {
            // 40 slots, 80 records, the index word still at slot 39: the walk from it finds record
            // 79 in the last slot, so the next record, 80, goes to slot 0.
            var dl = new DataLogger(false, Window.Tracks("SHORT", "INT"));
            dl.IndexAddress = 0;
            dl.DataAddress = 4;
            dl.Size = 40;
            var plc = new Memory(40, 80);
            Array.Copy(BitConverter.GetBytes(4 + 39 * 9), 0, plc.Bytes, 0, 3);
            using (var w = new Window(plc, dl))
            {
                w.Until(() => w.Chart.Tracks.Count == 2 && w.Track(0).Samples() == 40);
                lock (plc.Reads)
                    Array.Copy(new Memory(40, 81).Bytes, 4, plc.Bytes, 4, 9);
                w.Until(() => w.Track(0).Samples() == 41, 10);
                Assert.Equal(new PointF(80000, 180), w.Track(0)[40]);
                Assert.Equal(41, w.Rows);
            }
        }

        [Fact]
        public void TrackStatisticsCountTheFirstPointAndASinglePoint()
        {
            using (var chart = new Chart())
            {
                var t = new Track();
                chart.AddTrackY1(t);
                t.AddData(0, 5);
                t.UpdateStatistic();
                Assert.Equal(new[] { 5f, 5f, 5f, 0f }, new[] { t.Min, t.Max, t.Avg, t.Dev });
                t.AddData(1, 2);
                t.AddData(3, 4);
                t.UpdateStatistic();
                Assert.Equal(2, t.Min);
                Assert.Equal(5, t.Max);
                Assert.Equal(10f / 3, t.Avg, 4);
            }
        }
    }
}
