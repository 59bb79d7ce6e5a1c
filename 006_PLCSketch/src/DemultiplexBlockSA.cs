/*
 * Keeps a demultiplexer block's output count in the low three bits of configuration byte 8, stored
 * as count minus one. Setting the count also shows or hides output and select pins and resizes the
 * configuration buffer. CreateForLibrary builds the pins and flags first, because the setter reads
 * them.
 */
using System;
using System.Collections;
using LorleLor.Serialization;
using RalroVio.Controls;

namespace PLCSketch
{
	[FileVersion( "CFG_V01" )]
	public class DemultiplexBlockSA : MultiplexerBlockSA
	{
		public int Outputs
		{
			get
			{
				// The stored field 0..7 reads back as 1..8 outputs.
				return ( ( PrimitiveModule.ConfigurationBuffer[8] & 0x07 ) + 1 );
			}
			set
			{
				// Counts below 2 are raised to 2. Counts above 8 wrap in the three-bit field: 9
				// stores 0 and reads back as 1.
				int outputs = Math.Max( 2, value );

				// set configuration
				PrimitiveModule.ConfigurationBuffer[8] &= (byte) ( PrimitiveModule.ConfigurationBuffer[8] & ~0x07 );
				PrimitiveModule.ConfigurationBuffer[8] |= (byte) ( ( outputs - 1 ) & 0x07 );

				// make visible/hide pins
				Pin y1, y2;
				( y1 = GetPin( "Y1" ) ).Hide = ( y2 = GetPin( "Y2" ) ).Hide = GetPin( "Y3" ).Hide = GetPin( "Y4" ).Hide = true;
				GetPin( "Y5" ).Hide = GetPin( "Y6" ).Hide = GetPin( "Y7" ).Hide = GetPin( "Y8" ).Hide = true;
				GetPin( "S0" ).Hide = GetPin( "S1" ).Hide = GetPin( "S2" ).Hide = true;

				if ( outputs >= 0 )
				{
					y1.Hide = y2.Hide = false;
					if ( PosDecoder && !DecoderByte ) GetPin( "S0" ).Hide = false;
					else GetPin( "S0" ).Hide = false;
				}
				// With PosDecoder and DecoderByte both false, select pins follow the binary width:
				// 4 outputs show S0 and S1, and 5 to 8 outputs also show S2.
				if ( outputs >= 3 )
				{
					GetPin( "Y3" ).Hide = false;
					if ( PosDecoder && !DecoderByte ) GetPin( "S0" ).Hide = GetPin( "S1" ).Hide = false;
					else if ( !DecoderByte ) GetPin( "S1" ).Hide = false;
				}
				if ( outputs >= 4 )
				{
					GetPin( "Y4" ).Hide = false;
					if ( PosDecoder && !DecoderByte ) GetPin( "S0" ).Hide = GetPin( "S1" ).Hide = GetPin( "S2" ).Hide = false;
				}
				if ( outputs >= 5 )
				{
					GetPin( "Y5" ).Hide = false;
					if ( !DecoderByte ) GetPin( "S2" ).Hide = false;
				}
				if ( outputs >= 6 ) GetPin( "Y6" ).Hide = false;
				if ( outputs >= 7 ) GetPin( "Y7" ).Hide = false;
				if ( outputs >= 8 ) GetPin( "Y8" ).Hide = false;

				// Buffer length grows by three bytes per output, so 8 outputs gives 45 bytes.
				int newSize = ( 21 + 3 * outputs );
				byte[] oldCfg = PrimitiveModule.ConfigurationBuffer;
				this.PrimitiveModule.ConfigurationBuffer = new byte[newSize];
				// Copies the shorter length, so growing the buffer zero-fills its tail and
				// shrinking it drops trailing bytes.
				Array.Copy( oldCfg, PrimitiveModule.ConfigurationBuffer, Math.Min( PrimitiveModule.ConfigurationBuffer.Length, oldCfg.Length ) );
			}
		}

		public static new DemultiplexBlockSA CreateForLibrary()
		{
			DemultiplexBlockSA newDemux = new DemultiplexBlockSA();
			newDemux.Pins = new ArrayList();
			newDemux.Pins.Clear();
			newDemux.Pins.Add( new Pin( "Y1", Pin.Types.output, true, 1, 6 ) );
			newDemux.Pins.Add( new Pin( "Y2", Pin.Types.output, true, 2, 6 ) );
			newDemux.Pins.Add( new Pin( "Y3", Pin.Types.output, true, 3, 6 ) );
			newDemux.Pins.Add( new Pin( "Y4", Pin.Types.output, true, 4, 6 ) );
			newDemux.Pins.Add( new Pin( "Y5", Pin.Types.output, true, 5, 6 ) );
			newDemux.Pins.Add( new Pin( "Y6", Pin.Types.output, true, 6, 6 ) );
			newDemux.Pins.Add( new Pin( "Y7", Pin.Types.output, true, 7, 6 ) );
			newDemux.Pins.Add( new Pin( "Y8", Pin.Types.output, true, 8, 6 ) );
			// select
			newDemux.Pins.Add( new Pin( "S0", Pin.Types.zero, false, 9, 5 ) );
			newDemux.Pins.Add( new Pin( "S1", Pin.Types.zero, false, 9, 3 ) );
			newDemux.Pins.Add( new Pin( "S2", Pin.Types.zero, false, 9, 1 ) );
			newDemux.Pins.Add( new Pin( "X", Pin.Types.output, false, 1, 0 ) );
			newDemux.Multiplex = false;
			newDemux.PosDecoder = false;
			newDemux.DecoderByte = false;
			newDemux.BlockShape = Drawable.BlockShapes.Zero;
			newDemux.Name = "Demultiplex?";
			newDemux.ImageResource = "IMG_DEMUX";
			newDemux.Identifier = 127;
			newDemux.ExtendedType = Types.DEMUX_SHORT_SHORT;
			// Runs last, after the pins and decoder flags exist, so all eight outputs and S0 to S2
			// end up visible.
			newDemux.Outputs = 8;
			return newDemux;
		}
	}
}
