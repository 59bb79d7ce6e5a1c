/*
 * Builds the 48-byte configuration buffer of a frequency counter block on PrimitiveModule.
 * CreateForLibrary sets up five pins, starts the E input hidden and gives Setpoint a default of
 * 1000. AnalyzePinAndFillCfgBuffer writes each pin's absolute address into a fixed slot through
 * setter-only properties, adding a one-byte mask for the boolean pins X, E and Yp. It also copies
 * Setpoint into the last four bytes. GetProperties adds two read-only counters that are read from
 * the work buffer.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Text;


using LorleLor.Serialization;

using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class FrequencyCounterBlockWce : CodeBlockWce
	{
		#region [Configuration buffer]
		/// <summary>
		/// Slots run from 20 to 47: X 20..24, Y 25..28, E 29..33, Y1 34..37, Yp 38..42 and the
		/// setpoint 44..47. No setter here writes byte 43.
		/// </summary>
		const int CONFIG_BUFFER=48;
		#endregion

		#region [Publics]
		/// <summary>
		/// Serialized through BinSerializable with id 300. It reaches the configuration buffer only
		/// when AnalyzePinAndFillCfgBuffer copies it into bytes 44..47.
		/// </summary>
		[BinSerializable(300)]
		public uint Setpoint;

		#endregion	
		#region [CodeBlock virtuals]

		public override bool VariableWorkBuffer()
		{
			return true;
		}
		/// <summary>
		/// Adds 20 bytes to whatever the base class reserves.
		/// </summary>
		public override int LenVariableWorkBuffer()
		{
			//Call parent
			return (base.LenVariableWorkBuffer()+20);
		}
		public override bool VariableBackupWorkBuffer()
		{
			return true;
		}



		public int AddressX
		{
			set
			{
				byte[] aux;
				int start=20;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}
		/// <summary>
		/// Turns a bit index into a mask, e.g. 5 gives 0x20. The byte cast drops indices above 7,
		/// which give 0.
		/// </summary>
		public byte MaskX
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[24]=(byte) (1<<value);
			}
		}
		
		public int AddressYp
		{
			set
			{
				byte[] aux;
				int start=38;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}
		public byte MaskYp
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[42]=(byte) (1<<value);
			}
		}

		/// <summary>
		/// Takes a uint, so the full range of Setpoint fits in bytes 44..47.
		/// </summary>
		public uint TInternalValue
		{
			set
			{
				byte[] aux;
				int start=44;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public int AddressE
		{
			set
			{
				byte[] aux;
				int start=29;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public byte MaskE
		{
			set
			{
				PrimitiveModule.ConfigurationBuffer[33]=(byte) (1<<value);
			}
		}

		public int AddressY
		{
			set
			{
				byte[] aux;
				int start=25;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		public int AddressY1
		{
			set
			{
				byte[] aux;
				int start=34;
				aux = BitConverter.GetBytes(value);
				PrimitiveModule.ConfigurationBuffer[start] = aux[0];
				PrimitiveModule.ConfigurationBuffer[start+1] = aux[1];
				PrimitiveModule.ConfigurationBuffer[start+2] = aux[2];
				PrimitiveModule.ConfigurationBuffer[start+3] = aux[3];
			}
		}

		#endregion
		#region [Constructors]
		/// <summary>
		/// Unlike CounterBlockWce, this constructor sets TimeToRun to 100. The buffer starts as 48
		/// zero bytes.
		/// </summary>
		public FrequencyCounterBlockWce()
		{
			//Inherited property not serialized
			PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
			PrimitiveModule.ISC = 16;
			Mask=0;
			MaskAddress=0;

			TimeToRun=100;
			Cycles=0;
			QuantumTime=0;
			StackSegment=0;
			Help1="intro_frequencycounter.htm";
			Help2="configuration_frequencycounter.htm";
			Help3="";
		}

		public static FrequencyCounterBlockWce CreateForLibrary()
		{
			FrequencyCounterBlockWce b = new FrequencyCounterBlockWce()
			{
				//Assign the pins as the descriptor attributes
				Pins=new ArrayList()
			};
			//Clear the pins and assign them specifically
			b.Pins.Clear();
			//X pin
			b.Pins.Add(new Pin("X", Pin.Types.BOOL,false,1,0,Pin.PinType.ON_OFF));

			b.Pins.Add(new Pin("E", Pin.Types.BOOL,false,3,0,Pin.PinType.NONE));

			b.Pins.Add(new Pin("Yp", Pin.Types.BOOL,true,0,4,Pin.PinType.NONE));
			b.Pins.Add(new Pin("Y", Pin.Types.INT,true,1,4,Pin.PinType.NONE));
			b.Pins.Add(new Pin("Y1", Pin.Types.INT,true,2,4,Pin.PinType.NONE));
			b.BlockShape = Drawable.BlockShapes.SQUARE_TERM;
			//Reassign the default label with the name passed
			b.Name="FreqCounter?";

			//assigning visual resources
			b.ImageResource="IMG_COUNTER_DOWN";
			// Because E starts hidden, AnalyzePinAndFillCfgBuffer writes the dummy true address
			// and bit into bytes 29..33 until the pin is shown.
			b.GetPin("E").Hide=true;
			b.Identifier=102;
			//Default setpoint
			b.Setpoint=1000;
			return b;
		}
		#endregion

		#region [Properties]
		public override bool HasProperties()
		{
			return true;
		}
		#endregion

		#region [Static descriptors]
		public override ArrayList GetProperties()
		{
			ArrayList set = new ArrayList();
			//General properties
			set.AddRange(base.GetProperties());
			//Specific properties
			Property temp = new Property();
			// Both entries are read-only views into the work buffer, at offsets 32 and 36. Their
			// range is 0 to 4294967295, the full span of a uint.
			temp.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			temp.Name = "Edges";
			temp.Address = 32;
			temp.Type = Pin.Types.INT;
			temp.Remark = App.Resources.GetString("STRING_BLOCK_FREQCOUNTER_COUNTEREDGES");
			temp.EU="";
			temp.Digits=0;
			temp.MinValue = 0;
			temp.MaxValue = 4294967295;
			temp.ReadOnly = true;
			temp.Formula = "";
			temp.InvFormula = "";
			set.Add(temp);

			temp = new Property();
			temp.MemoryArea = Property.MemoryAreas.WORKBUFFER_AREA;
			temp.Name = "TOne";
			temp.Address = 36;
			temp.Type = Pin.Types.INT;
			temp.Remark = App.Resources.GetString("STRING_BLOCK_FREQCOUNTER_ONECOUNTER");
			temp.EU="";
			temp.Digits=0;
			temp.MinValue = 0;
			temp.MaxValue = 4294967295;
			temp.ReadOnly = true;
			temp.Formula = "";
			temp.InvFormula = "";
			set.Add(temp);	
			return set;
		}
		#endregion
		#region [CodeBlock virtual]
	
		/// <summary>
		/// Every slot has a fixed offset, so the order of the writes does not matter. Only E is
		/// checked for Hide; every other pin always writes its own address.
		/// </summary>
		public override void AnalyzePinAndFillCfgBuffer()
		{
			Pin p = GetPin("X");
			AddressX=p.AbsoluteAddress;
			MaskX=p.Bit;
			p = GetPin("Y");
			AddressY=p.AbsoluteAddress;
			p = GetPin("Y1");
			AddressY1=p.AbsoluteAddress;
			p = GetPin("Yp");
			//Boolean variables
			AddressYp=p.AbsoluteAddress;
			MaskYp=p.Bit;
			// Copied on every run, so a changed Setpoint reaches the buffer only after this method
			// runs again.
			TInternalValue=Setpoint;

			p = GetPin("E");

			if (!(p.Hide))
			{
				AddressE = p.AbsoluteAddress;
				MaskE = p.Bit;
			}
			else
			{
				//ADDR STATIC_TRUE DUMMY
				AddressE=DummyTrueAddress;
				MaskE=DummyTrueBit;
			}
			
		}
		#endregion
	}
}
