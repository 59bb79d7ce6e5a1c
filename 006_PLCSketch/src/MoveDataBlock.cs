/*
 * Models a data-move function block with four modes, whose settings live in a 31-byte
 * configuration buffer on PrimitiveModule. The mode sits in the low two bits of byte 8, and each
 * pin maps to a 24-bit address slot, some with a one-hot mask byte. CreateForLibrary builds the
 * pin set for a chosen mode and stores that mode. AnalyzePinAndFillCfgBuffer later switches on the
 * stored mode and copies pin addresses, bits and table lengths into the buffer. When the table
 * pins lack a usable size, it reports through App.AddError instead.
 */
using System;
using System.Collections;
using System.Text;
using System.Xml.Serialization;
using LorleLor.Serialization;
using RalroVio.Controls;



namespace PLCSketch
{
  #region MoveDataBlock
	/// <summary>
	/// Summary description for Code Blocks
	/// </summary>
	[ FileVersion( "CFG_V01" ) ]
	public class MoveDataBlock : CodeBlock
	{
		/// <summary>
		/// The highest offset written is 30, the CLK mask, so 31 bytes cover every slot; byte 26 is
		/// not written by this block.
		/// </summary>
		const int CONFIG_BUFFER = 31;
    
    #region Enumerations
		public enum MoveDataTypes { MOVE, MOVECLOCKED, TABLESEQUENCER, FILLER };
		#endregion

		/// <summary>
		/// The mode is the two-bit value in bits 0 and 1 of byte 8: 0 is MOVE, 1 MOVECLOCKED, 2
		/// TABLESEQUENCER and 3 FILLER. The setter clears both bits with 252 (0xfc) before ORing in
		/// the new code, so MOVE and any unlisted value leave 0.
		/// </summary>
		public MoveDataTypes MoveDataType
		{
			get
			{
				if( ( this.PrimitiveModule.ConfigurationBuffer[ 8 ] & 0x03 ) == 0x01 )
					return( MoveDataTypes.MOVECLOCKED );
				if( ( this.PrimitiveModule.ConfigurationBuffer[ 8 ] & 0x03 ) == 0x02 )
					return( MoveDataTypes.TABLESEQUENCER );
				if( ( this.PrimitiveModule.ConfigurationBuffer[ 8 ] & 0x03 ) == 0x03 )
					return( MoveDataTypes.FILLER );
				return( MoveDataTypes.MOVE );
			}
			set
			{			
				this.PrimitiveModule.ConfigurationBuffer[ 8 ] &= 252;
				switch( value )
				{
					case MoveDataTypes.MOVECLOCKED: 
						this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 0x01;
						break;
					case MoveDataTypes.TABLESEQUENCER: 
						this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 0x02;
						break;
					case MoveDataTypes.FILLER: 
						this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 0x03;
						break;
					case MoveDataTypes.MOVE: 
					default: 
						break;
				}
			}
		}

		/// <summary>
		/// Bit 4 of byte 8 is set with 0x10 and cleared with 0xef, so the mode bits are kept.
		/// </summary>
		public bool NegateE
		{
			set
			{
				if( value == true )			
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] |= 0x10;
				else
					this.PrimitiveModule.ConfigurationBuffer[ 8 ] &= 0xef;
			}
		}				

		/// <summary>
		/// E input address in bytes 9 to 11, taken from the first three bytes BitConverter gives
		/// for the value. On a little-endian host these are the low 24 bits, least significant
		/// first, so 0x001234 becomes 34 12 00. The other address setters and TableLen use the same
		/// layout.
		/// </summary>
		public int AddressE
		{
			set
			{ 
				int rep = 9;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		/// <summary>
		/// One-hot mask in byte 12, so bit number 5 gives 0x20; numbers of 8 or more shift out of
		/// the byte and store 0.
		/// </summary>
		public byte MaskE
		{
			set
			{ 
				this.PrimitiveModule.ConfigurationBuffer[ 12 ] = (byte) ( 1 << value );
			}
		}

		/// <summary>
		/// CLK address in bytes 27 to 29, with its mask in byte 30; in MOVE and MOVECLOCKED the
		/// START pin fills this slot.
		/// </summary>
		public int AddressCLK
		{
			set
			{ 
				int rep = 27;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		public byte MaskCLK
		{
			set
			{ 
				this.PrimitiveModule.ConfigurationBuffer[ 30 ] = (byte) ( 1 << value );
			}
		}

		/// <summary>
		/// X address in bytes 13 to 15: the source table in the move modes, the table in
		/// TABLESEQUENCER, or the X input in FILLER.
		/// </summary>
		public int AddressX
		{
			set
			{
				int rep = 13;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		/// <summary>
		/// Y address in bytes 19 to 21: the destination table in the move modes, the Y output in
		/// TABLESEQUENCER, or the table in FILLER.
		/// </summary>
		public int AddressY
		{
			set
			{
				int rep = 19;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		/// <summary>
		/// ET address in bytes 22 to 24, with its mask in byte 25.
		/// </summary>
		public int AddressET
		{
			set
			{ 
				int rep = 22;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}

		public byte MaskET
		{
			set
			{ 
				this.PrimitiveModule.ConfigurationBuffer[ 25 ] = (byte) ( 1 << value );
			}
		}

		/// <summary>
		/// Table length in bytes, stored with the same 24-bit layout in bytes 16 to 18, between the
		/// X and Y slots.
		/// </summary>
		public int TableLen
		{
			set
			{
				int rep = 16;
				byte[] Addr24 = BitConverter.GetBytes ( value );
				this.PrimitiveModule.ConfigurationBuffer[ rep ] = Addr24[ 0 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 1 ] = Addr24[ 1 ];
				this.PrimitiveModule.ConfigurationBuffer[ rep + 2 ] = Addr24[ 2 ];
			}
		}
		//-------------------------------------------------------
		public MoveDataBlock()
		{
			// A zeroed buffer reads as MOVE mode with E not negated and empty slots until
			// CreateForLibrary or AnalyzePinAndFillCfgBuffer fills them.
			this.PrimitiveModule.ConfigurationBuffer = new byte[ CONFIG_BUFFER ];

			Mask = 0;
			MaskAddress = 0;
			Cycles = 0;
			QuantumTime = 0;
			StackSegment = 0;
			this.PrimitiveModule.ISC = 7;

			Help1				= "intro_movememory.htm";
			Help2				= "configuration_movememory.htm";
			Help3				= "";
		}

		//-------------------------------------------------------
		public static MoveDataBlock CreateForLibrary( MoveDataTypes type )
		{
			MoveDataBlock moveData = new MoveDataBlock();
			// A fresh list holds only the pins for the chosen mode; E and ET are added for every
			// mode.
			moveData.Pins				= new ArrayList();
			moveData.Pins.Clear();

			moveData.Pins.Add( new Pin( "E", Pin.Types.Boolean, false, 3, 0, Pin.PinType.Normal ) );
			moveData.Pins.Add( new Pin( "ET", Pin.Types.Boolean, true, 2, 3, Pin.PinType.Normal ) );

			// The pin names chosen here for each mode are the ones AnalyzePinAndFillCfgBuffer
			// looks up in the same mode's branch, so a renamed pin must be renamed in both places.
			switch( type )
			{
				case MoveDataTypes.MOVE: 
					moveData.Pins.Add( new Pin( "START", Pin.Types.Boolean, false, 2, 0, Pin.PinType.BigArrow ) );						
					// The plain move hides START, so the analysis writes the dummy-true address
					// and bit into the CLK slot for it.
					moveData.GetPin( "START" ).Hide = true;
					moveData.Pins.Add( new Pin( "TBLX", Pin.Types.Array | Pin.Types.Bit, false, 0, 0, Pin.PinType.Normal ) );
					moveData.Pins.Add( new Pin( "TBLY", Pin.Types.Array | Pin.Types.Bit, true, 0, 3, Pin.PinType.Normal ) );
					moveData.GetPin( "TBLY" ).HaveToConnect = true;
					moveData.Name = "Move?";
					break;
				case MoveDataTypes.MOVECLOCKED:
					moveData.Pins.Add( new Pin( "START",Pin.Types.Boolean, false, 2, 0, Pin.PinType.BigArrow ) );
					moveData.Pins.Add( new Pin( "TBLX", Pin.Types.Array | Pin.Types.Bit, false, 0, 0, Pin.PinType.Normal ));
					moveData.Pins.Add( new Pin( "TBLY", Pin.Types.Array | Pin.Types.Bit, true, 0, 3, Pin.PinType.Normal ) );
					moveData.GetPin( "TBLY" ).HaveToConnect = true;
					moveData.Name = "Move?";
					break;
				case MoveDataTypes.TABLESEQUENCER:
					moveData.Pins.Add( new Pin( "CLK",Pin.Types.Boolean, false, 2, 0, Pin.PinType.BigArrow ));
					moveData.Pins.Add( new Pin( "TBL", Pin.Types.Array | Pin.Types.Bit, false, 0, 0, Pin.PinType.Normal ) );					
                    // The sequencer reads table TBL and outputs one Integer Y, while FILLER below
                    // takes an Integer X and writes table TBL.
                    moveData.Pins.Add( new Pin( "Y", Pin.Types.Integer, true, 0, 3, Pin.PinType.Normal ) );					
					moveData.GetPin( "TBL" ).HaveToConnect = true;
					moveData.Name = "TableSequencer?";
					break;
				case MoveDataTypes.FILLER:
					moveData.Pins.Add( new Pin( "CLK",Pin.Types.Boolean, false, 2, 0, Pin.PinType.BigArrow ));
					moveData.Pins.Add( new Pin( "X",Pin.Types.Integer, false, 0, 0, Pin.PinType.Normal ) );
					moveData.Pins.Add( new Pin( "TBL", Pin.Types.Array | Pin.Types.Bit, true, 0, 3, Pin.PinType.Normal ) );					
					moveData.GetPin( "TBL" ).HaveToConnect = true;
					moveData.Name = "Filler?";
					break;
			}

			// Stores the mode in byte 8; AnalyzePinAndFillCfgBuffer switches on this value, so it
			// must match the pins just added.
			moveData.MoveDataType = type;

			moveData.BlockShape = Drawable.BlockShapes.Arrow;

			return( moveData );
		}
		//-------------------------------------------------------
		public override void AnalyzePinAndFillCfgBuffer()
		{	
			// QuantumTime is set to 1500 on each analysis, replacing the 0 the constructor gave
			// it.
			this.QuantumTime		= 1500;
			Pin pin = GetPin("E");
			// A hidden E gets the dummy-true address and bit in the buffer and on the pin itself,
			// so the pin reports the same values the buffer holds.
			if(pin.Hide)
			{
				this.AddressE = DummyTrueAddress;
				this.MaskE	= DummyTrueBit;
				pin.AbsoluteAddress = DummyTrueAddress;
				pin.Bit = DummyTrueBit;
			}
			else 
			{
				this.AddressE = pin.AbsoluteAddress;
				this.MaskE	= pin.Bit;
			}
				
			// Check for negated inputs
			this.NegateE = pin.Shape == Pin.PinType.ClosedCircle;

			// Get boolean outputs addresses
			pin = GetPin("ET");
			// For a hidden ET the mask is given 0, which MaskET turns into 1 << 0 = 0x01 in byte
			// 25, while the pin itself is set to DummyTrueBit.
			if(pin.Hide)
			{
				this.AddressET = DummyTrueAddress;
				this.MaskET	= 0;
				pin.AbsoluteAddress = DummyTrueAddress;
				pin.Bit = DummyTrueBit;

			}
			else 
			{
				this.AddressET = pin.AbsoluteAddress;
				this.MaskET	= pin.Bit;
			}		
			
      Pin pinTBL;
      Pin pinTBLy;
			switch( this.MoveDataType )
			{
				case MoveDataTypes.MOVE:
					// Analyze CLK input
					pin = GetPin("START");
					if(pin.Hide)
					{
						this.AddressCLK = DummyTrueAddress;
						this.MaskCLK = DummyTrueBit;
					}
					else 
					{
						this.AddressCLK = pin.AbsoluteAddress;
						this.MaskCLK = pin.Bit;
					}
					pinTBL = GetPin("TBLX");					
					pinTBLy = GetPin("TBLY");
					// Both tables must have the same positive byte length. For example, TBLX and
					// TBLY of 10 bytes each store 10 as TableLen along with both addresses.
					// Lengths of 10 and 8, or a length of 0, record REBUILD_ERROR_ARRAYMISMATCH
					// and leave bytes 13 to 21 as they were.
					if( pinTBL.ByteLen > 0 && pinTBL.ByteLen == pinTBLy.ByteLen )
					{
						this.TableLen = pinTBL.ByteLen;
						this.AddressX	 = pinTBL.AbsoluteAddress;						
						this.AddressY	= pinTBLy.AbsoluteAddress;
					}
					else
						App.AddError( new Error( App.Resources.GetString( "REBUILD_ERROR_ARRAYMISMATCH" ), String.Format( App.Resources.GetString( "REBUILD_CONTEXT_COMPILINGPROGRAM" ), ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).PLC.Code, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ), new FBDMessageFinder( pinTBL.PinLocation, ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ) ) );
					break;
				// MOVECLOCKED runs the same steps as MOVE, but its START pin is created visible,
				// so unless hidden later its own address and bit fill the CLK slot.
				case MoveDataTypes.MOVECLOCKED:

					// Analyze CLK input
					pin = GetPin("START");
					if(pin.Hide)
					{
						this.AddressCLK = DummyTrueAddress;
						this.MaskCLK = DummyTrueBit;
					}
					else 
					{
						this.AddressCLK = pin.AbsoluteAddress;
						this.MaskCLK = pin.Bit;
					}
					
					pinTBL = GetPin("TBLX");					
					pinTBLy = GetPin("TBLY");
					if( pinTBL.ByteLen > 0 && pinTBL.ByteLen == pinTBLy.ByteLen )
					{
						this.TableLen = pinTBL.ByteLen;
						this.AddressX	 = pinTBL.AbsoluteAddress;
						this.AddressY	= pinTBLy.AbsoluteAddress;
					}
					else
						App.AddError( new Error( App.Resources.GetString( "REBUILD_ERROR_ARRAYMISMATCH" ), String.Format( App.Resources.GetString( "REBUILD_CONTEXT_COMPILINGPROGRAM" ), ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).PLC.Code, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ), new FBDMessageFinder( pinTBL.PinLocation, ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ) ) );
					break;
				// The sequencer checks only that TBL has a positive length. TBL goes into the X
				// slot and the Y output into the Y slot, while a length of 0 or less records
				// REBUILD_ERROR_ARRAYUNDFINED located at TBL.
				case MoveDataTypes.TABLESEQUENCER:
					// Analyze CLK input
					pin = GetPin("CLK");
					if(pin.Hide)
					{
						this.AddressCLK = DummyTrueAddress;
						this.MaskCLK = DummyTrueBit;
					}
					else 
					{
						this.AddressCLK = pin.AbsoluteAddress;
						this.MaskCLK = pin.Bit;
					}
					
					pin = GetPin("TBL");					
					if( pin.ByteLen > 0 )
					{
						this.TableLen = pin.ByteLen;
						this.AddressX	 = pin.AbsoluteAddress;
						pin = GetPin("Y");
						this.AddressY = pin.AbsoluteAddress;
					}
					else
						App.AddError( new Error( App.Resources.GetString( "REBUILD_ERROR_ARRAYUNDFINED" ), String.Format( App.Resources.GetString( "REBUILD_CONTEXT_COMPILINGPROGRAM" ), ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).PLC.Code, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ), new FBDMessageFinder( pin.PinLocation, ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ) ) );
					break;
				// FILLER mirrors the sequencer with the roles swapped: its output table TBL goes
				// into the Y slot and the X input into the X slot, with the same length check and
				// error.
				case MoveDataTypes.FILLER:
					// Analyze CLK input
					pin = GetPin("CLK");
					if(pin.Hide)
					{
						this.AddressCLK = DummyTrueAddress;
						this.MaskCLK = DummyTrueBit;
					}
					else 
					{
						this.AddressCLK = pin.AbsoluteAddress;
						this.MaskCLK = pin.Bit;
					}
				
					pin = GetPin("TBL");					
					if( pin.ByteLen > 0 )
					{
						this.TableLen = pin.ByteLen;
						this.AddressY	 = pin.AbsoluteAddress;
						pin = GetPin("X");
						this.AddressX = pin.AbsoluteAddress;
					}
					else
						App.AddError( new Error( App.Resources.GetString( "REBUILD_ERROR_ARRAYUNDFINED" ), String.Format( App.Resources.GetString( "REBUILD_CONTEXT_COMPILINGPROGRAM" ), ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).PLC.Code, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ), new FBDMessageFinder( pin.PinLocation, ((PLCSketch.Program)( Diagram.Parent )).PLC.Name, ((PLCSketch.Program)( Diagram.Parent )).Name, Diagram.Name ) ) );
					break;
			}		

		}
	}

	#endregion
}
