using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using RalroVio.Controls;
using Xunit;

namespace Embedded.Tests.RalroVio
{
    public class ControlsTests
    {
        class Typing : ExTextBox
        {
            public void Type(string keys)
            {
                foreach (char c in keys)
                {
                    var e = new KeyPressEventArgs(c);
                    OnKeyPress(e);
                    if (!e.Handled) Text += c;
                }
            }
        }

        [Fact]
        public void ExTextBoxTakesOnlyWhatItsFilterAllows()
        {
            using (var form = new Form())
            {
                var txt = new Typing { Filter = ExTextBox.Filters.INTEGER_NUMBER, BorderStyle = BorderStyle.FixedSingle };
                form.Controls.Add(txt);
                form.Show();
                Exception paintError = null;
                System.Threading.ThreadExceptionEventHandler onError = (s, e) => paintError = e.Exception;
                Application.ThreadException += onError;
                try { txt.Refresh(); }   // paints its own border
                finally { Application.ThreadException -= onError; }
                Assert.Null(paintError);

                string entered = null;
                txt.EnterPress += (s, e) => entered = e.Text;
                txt.Type("-1a2.5\r");
                Assert.Equal("-125", txt.Text);
                Assert.Equal(-125, txt.Value);
                Assert.Equal("-125", entered);

                txt.Text = "";
                txt.Filter = ExTextBox.Filters.HEX_NUMBER;
                txt.Type("1fG-");
                Assert.Equal(0x1f, txt.Value);
            }
        }

        class Clicking : SelectBox
        {
            public void Click(int x, int y)
            {
                OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, x, y, 0));
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, x, y, 0));
            }
            public void Key(Keys k) { OnKeyDown(new KeyEventArgs(k)); }
        }

        [Fact]
        public void SelectBoxOpensWholeOverItsFormAndPicksTheLastEntryOfALongList()
        {
            using (var form = new Form { StartPosition = FormStartPosition.Manual, Location = new Point(50, 50), ClientSize = new Size(300, 60) })
            {
                var panel = new Panel { Location = new Point(20, 10), Size = new Size(200, 40) };
                var box = new Clicking { Location = new Point(10, 5), Size = new Size(150, 20) };
                panel.Controls.Add(box);
                form.Controls.Add(panel);
                form.Show();
                for (int n = 0; n < 12; n++)
                    box.AddItem(n, "item " + n);
                int changes = 0;
                box.SelectIndexChanged += (s, e) => changes++;
                Point closed = box.PointToScreen(Point.Empty);

                box.Click(5, 5);                       // opens 8 rows, far past the form's bottom edge
                Form list = box.FindForm();
                Assert.Equal(closed, list.PointToScreen(box.Location));
                var bar = (ScrollBar)box.Controls[0];
                bar.Value = bar.Maximum;               // the last page
                box.Refresh();
                Point last = new Point(5, box.Height - 6);
                Assert.True(list.Bounds.Contains(box.PointToScreen(last)), "the last row is cut off");
                Assert.Equal(box.Size, list.ClientSize);

                box.Click(last.X, last.Y);
                Assert.Equal(11, box.SelectedIndex);
                Assert.Equal(11, box.SelectedItem);
                Assert.Equal(1, changes);
                Assert.Same(panel, box.Parent);        // closed back in place
                Assert.Equal(new Point(10, 5), box.Location);
                Assert.True(list.IsDisposed);
            }
        }

        [Fact]
        public void SelectBoxWithNoSelectionOpensOnSpaceAndClosesOnASecondClick()
        {
            using (var form = new Form())
            {
                var panel = new Panel { Size = new Size(200, 40) };
                var box = new Clicking { Location = new Point(10, 5), Size = new Size(150, 20) };
                panel.Controls.Add(box);
                form.Controls.Add(panel);
                form.Show();
                box.AddItem(1, "one");
                box.AddItem(2, "two");
                box.SelectedIndex = -1;

                box.Key(Keys.Space);
                Assert.NotSame(panel, box.Parent);     // open in its own window
                box.Click(5, 5);                       // the header again, no row hovered
                Assert.Same(panel, box.Parent);
                Assert.Equal(new Point(10, 5), box.Location);
                Assert.Equal(-1, box.SelectedIndex);
            }
        }

        class Editing : global::RalroVio.Controls.Buffer
        {
            public void ClickFirstByte()
            {
                var r = (Rectangle)typeof(global::RalroVio.Controls.Buffer).GetField("m_DataRectangle", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this);
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, r.Left + 2, r.Top + 2, 0));
            }
            public void LeaveIt() { OnLeave(EventArgs.Empty); }
            public void PaintNow() { using (var g = CreateGraphics()) OnPaint(new PaintEventArgs(g, ClientRectangle)); }
        }

        [Fact]
        public void BufferKeepsATypedByteWhenLeftAndPaintsAnEmptyArray()
        {
            using (var form = new Form())
            {
                var buf = new Editing { Size = new Size(300, 200) };
                form.Controls.Add(buf);
                form.Show();
                var data = new byte[40];
                buf.Array = data;
                buf.ClickFirstByte();
                var editor = (TextBox)buf.Controls[0];
                Assert.True(editor.Visible);
                editor.Text = "AB";                    // both hex digits typed over "00"
                buf.LeaveIt();
                Assert.Equal(0xAB, data[0]);

                buf.Array = new byte[0];
                buf.PaintNow();
            }
        }

        static Band NewBand(int startHour, int stopHour)
        {
            var b = new Band();
            for (int d = 0; d < 7; d++) { b.StartTime[d].Hours = (short)startHour; b.StopTime[d].Hours = (short)stopHour; }
            return b;
        }

        [Fact]
        public void WeekProgramKeepsItsBandsAndRefusesTooMany()
        {
            using (var form = new Form())
            {
                var week = new WeekProgram { MaxBands = 2 };
                week.Days = 7;
                week.VisibleBands = 2;
                form.Controls.Add(week);
                form.Show();
                week.Bands = new ArrayList { NewBand(6, 8), NewBand(17, 22) };

                Assert.True(week.ValidateData());
                Assert.Equal(2, week.DayBands.Count);
                Assert.Equal(17, ((Band)week.DayBands[1]).StartTime[3].Hours);
                Assert.Equal(22, ((Band)week.DayBands[1]).StopTime[6].Hours);
                Assert.False(week.AddBand(new Band()));
                Assert.Throws<TooMuchBandsException>(() => week.Bands = new ArrayList { NewBand(1, 2), NewBand(3, 4), NewBand(5, 6) });
                Assert.Equal(2, week.Bands.Count);

                week.Bands = new ArrayList { NewBand(8, 12), NewBand(10, 14) };   // overlapping bands
                Assert.False(week.ValidateData());
            }
        }

        [Fact]
        public void YearDaysKeepsHolidaysAndRefusesAReversedPeriod()
        {
            using (var form = new Form())
            {
                var year = new YearDays();
                form.Controls.Add(year);
                form.Show();
                year.Dates = new Date[24];
                year.Dates[0] = new Date(12, 25);
                year.Dates[1] = new Date(1, 6);
                year.StartDates[0] = new Date(8, 1);
                year.StopDates[0] = new Date(8, 20);
                year.Fill();

                Assert.True(year.ValidateData());
                Assert.Equal(new Date(12, 25), year.Dates[0]);
                Assert.Equal(new Date(1, 6), year.Dates[1]);
                Assert.True(year.Dates[2].IsZero());
                Assert.Equal(new Date(8, 20), year.StopDates[0]);

                year.StartDates[1] = new Date(9, 30);
                year.StopDates[1] = new Date(9, 1);
                year.Fill();
                Assert.False(year.ValidateData());
                Assert.Equal(new Date(12, 25), year.Dates[0]);
            }
        }

        [Fact]
        public void YearDaysShowsEachHolidaySlotInAPlaceOfItsOwn()
        {
            using (var form = new Form())
            {
                var year = new YearDays();
                form.Controls.Add(year);
                form.Show();
                // 24 holiday slots and 5 start and 5 stop boxes of the periods
                var panels = year.Controls.OfType<Panel>().Select(p => p.Bounds).ToList();
                Assert.Equal(34, panels.Count);
                Assert.Equal(34, panels.Select(b => b.Location).Distinct().Count());
                Assert.All(panels, b => Assert.True(year.ClientRectangle.Contains(b)));
            }
        }

        // The DDC's and the stand-alone controller's calendars alike.
        [Fact]
        public void YearDaysWceAndSAKeepTheirHolidaysWhenAPeriodIsRefused()
        {
            foreach (dynamic year in new UserControl[] { new YearDaysWce(), new YearDaysSA() })
                using (var form = new Form())
                {
                    form.Controls.Add(year);
                    form.Show();
                    year.Dates[0] = new Date(12, 25);
                    year.StartDates[0] = new Date(9, 30);
                    year.StopDates[0] = new Date(9, 1);
                    year.Fill();

                    Assert.False((bool)year.ValidateData());
                    Assert.Equal(new Date(12, 25), (Date)year.Dates[0]);
                }
        }
    }
}
