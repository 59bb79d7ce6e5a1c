using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DataLoggers
{
	/// <summary>
	/// Start of the data-logger window without a PLC: the logger lies in SimulatorCom's memory
	/// (index word at 0, 1000 records of 13 bytes from address 10: type, date and time, two SHORT
	/// channels, two BOOL channels), which takes a new sample every second as a running PLC would.
	/// </summary>
	static class Program
	{
		[STAThread]
		static void Main()
		{
			List<DataLogger.TrackDescriptor> tracks = new List<DataLogger.TrackDescriptor>();
			string[] names = { "CH0", "CH1", "D0", "D1" };
			string[] types = { "SHORT", "SHORT", "BOOL", "BOOL" };
			Color[] colors = { Color.Yellow, Color.Cyan, Color.Orange, Color.Magenta };
			for (int i = 0; i < names.Length; i++)
			{
				DataLogger.TrackDescriptor t = new DataLogger.TrackDescriptor();
				t.Name = names[i];
				t.Type = types[i];
				t.Color = colors[i];
				tracks.Add(t);
			}

			DataLogger dl = new DataLogger(true, tracks);
			dl.IndexAddress = 0;
			dl.DataAddress = 10;
			dl.Size = 1000;

			SimulatorCom com = new SimulatorCom();
			Timer plc = new Timer();
			plc.Interval = 1000;
			plc.Tick += delegate { com.Sample(); };
			plc.Start();

			Application.EnableVisualStyles();
			Application.Run(new UIDataLogger(dl, com));
		}
	}
}
