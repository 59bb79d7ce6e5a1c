/*
 * Describes one RONOFF block for the sketch designer: it owns a 76-byte configuration buffer and
 * two 12-byte setpoint buffers on PrimitiveModule, and nearly every property is a setter or getter
 * for a fixed offset in one of them. The constructor must allocate those buffers before any
 * property is touched. CreateForLibrary adds the pins before setting Steps, because the Steps
 * setter looks pins up. At compile time AnalyzePinAndFillCfgBuffer copies pin addresses and bit
 * masks into the configuration buffer. GenerateHMINode and GetProperties publish the same setpoint
 * and work-buffer offsets to the HMI, and FillPinsbyHMI pushes the X value to Xp, Xc and their
 * linked pins during simulation.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.ServiceModel;
using System.Resources;
using System.Management;
using System.Collections.Generic;

using System.Windows.Media;

using SelriVo.Runtime;

using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;


using PLCSketch;
using SelriVo;
using SelriVo.Designer;
using SelriVo.IO;

namespace PLCSketch
{
	/****************************************************
	** Name ROnOffBlockWce
	** Description Custom block for RONOFF behaviour
	** Tags Implementation
	****************************************************/

    [FileVersion("CFG_V01")]
    public class ROnOffBlockWce : CodeBlockWce
	{

        #region Sub ID

        /// <summary>
        /// Each member becomes the sub-code, the third part of an HMI node ID, set through
        /// HMINode.HMIID_SetSubCode in GenerateHMINode; changing a value changes the IDs that
        /// method emits.
        /// </summary>
        public enum RONOFF_SUBIDS
		{
            /// <summary>
            /// Numbering starts at 1 because GenerateHMINode gives sub-code 0 to the group node
            /// itself; the implicit values then run CODE_Y1 = 2 up to CODE_Y4MAN = 14.
            /// </summary>
            CODE_X = 1,
            CODE_Y1,
            CODE_Y2,
            CODE_Y3,
            CODE_Y4,
            CODE_XP,
            CODE_E,
            CODE_INV,
            CODE_EC,

            CODE_DIFF,
            CODE_Y1MAN,
            CODE_Y2MAN,
            CODE_Y3MAN,
            CODE_Y4MAN,

            /// <summary>
            /// The explicit 16 restarts the count, so no member has 15 and the members after it are
            /// CODE_XWP = 17, CODE_AM = 18, CODE_SETPOINTS = 19 and CODE_PROPERTIES = 20.
            /// </summary>
            CODE_ERR = 16,
            CODE_XWP,

            CODE_AM,
            CODE_SETPOINTS,
            CODE_PROPERTIES,
        };

        #endregion

        #region Buffer

        /// <summary>
        /// Length of ConfigurationBuffer. The setters below write the flag byte 20, the step byte
        /// 21, address fields from offset 24, and the two-byte loop count at 71–72, so every offset
        /// they use stays below 76.
        /// </summary>
        private const int CONFIG_BUFFER = 76;
        /// <summary>
        /// Length of both setpoint buffers. The setters here use bytes 0–5, 8 and 9, and the
        /// Setpoints HMI buffer node exposes all 12 bytes.
        /// </summary>
        private const int SP_BUFFER = 12;

		#endregion

		#region Marshalling and Journaling

		/// <summary>
		/// Marked for binary serialization; the constructor sets it to TEMPERATURE_A and no other
		/// member of this class writes it.
		/// </summary>
		[BinSerializable(300)]
		public EU.Ranges EURange;

        #endregion

        #region Properties

        /// <summary>
        /// Number of active output stages. The setter accepts only 1 to 4 and ignores any other
        /// value, leaving the buffer, the pins and the image unchanged. It stores value-1 in byte
        /// 21, shows the Y pins up to the count and hides the others, and picks the matching image.
        /// Because it calls GetPin for all four Y pins, those pins must exist before Steps is set.
        /// </summary>
        public int Steps
        {
            set
            {
                // Inside this branch value is at least 1, so Y1 is always shown and only Y2–Y4 can
                // be hidden.
                if( value >= 1 && value <= 4 )
                {
                    // Configuration Buffer
                    PrimitiveModule.ConfigurationBuffer[21] = (byte) ( value-1 );

                    // Visual
                    if( value>=1 ) GetPin( "Y1" ).Hide = false;
                    else GetPin( "Y1" ).Hide = true;
                    if( value>=2 ) GetPin( "Y2" ).Hide = false;
                    else GetPin( "Y2" ).Hide = true;
                    if( value>=3 ) GetPin( "Y3" ).Hide = false;
                    else GetPin( "Y3" ).Hide = true;
                    if( value>=4 ) GetPin( "Y4" ).Hide = false;
                    else GetPin( "Y4" ).Hide = true;
                    // Only one of these four tests matches, so the image ends up as IMG_RONOFF_G
                    // followed by the step count, for example IMG_RONOFF_G3 for 3 steps.
                    if( value==1 ) ImageResource = "IMG_RONOFF_G1";
                    if( value==2 ) ImageResource = "IMG_RONOFF_G2";
                    if( value==3 ) ImageResource = "IMG_RONOFF_G3";
                    if( value==4 ) ImageResource = "IMG_RONOFF_G4";
                }
            }
            get
            {
                // Reads only the low two bits of byte 21 and adds one, so the result always lies
                // between 1 and 4; a stored 2 gives 3 steps, and higher bits are ignored.
                return ( ( PrimitiveModule.ConfigurationBuffer[21] & 0x3 ) + 1 );
            }
        }

        /// <summary>
        /// Reports that the block uses a variable-length work buffer, whose size
        /// LenVariableWorkBuffer gives.
        /// </summary>
        public override bool VariableWorkBuffer()
        {
            return true;
        }

        public override int LenVariableWorkBuffer()
        {
            // The work buffer is six bytes longer than the base size.
            return base.LenVariableWorkBuffer() + 6;
        }

        public override bool VariableBackupWorkBuffer()
        {
            return true;
        }

        /// <summary>
        /// Flag in bit 1 of byte 20. Clearing it with 0xFD leaves bit 0, which
        /// AnalyzePinAndFillCfgBuffer uses for the Xp pin, and bit 2 unchanged. GenerateHMINode
        /// turns this flag into node.Info.
        /// </summary>
        public bool CentralXp
        {
            set
            {
                if( value ) PrimitiveModule.ConfigurationBuffer[20] |= 2;
                else PrimitiveModule.ConfigurationBuffer[20] &= 0xFD;
            }
            get
            {
                return ( PrimitiveModule.ConfigurationBuffer[20] & 2 ) == 2;
            }
        }

        /// <summary>
        /// Flag in bit 2 of byte 20; clearing it with 0xFB keeps bits 0 and 1. No other member of
        /// this class reads it.
        /// </summary>
        public bool DoubleXp
        {
            set
            {
                if( value ) PrimitiveModule.ConfigurationBuffer[20] |= 4;
                else PrimitiveModule.ConfigurationBuffer[20] &= 0xFB;
            }
            get
            {
                return ( PrimitiveModule.ConfigurationBuffer[20] & 4 ) == 4;
            }
        }

        /// <summary>
        /// Write-only. Stores the E pin address as four bytes at offsets 32–35 in BitConverter's
        /// host byte order; on little-endian hardware 0x00001234 is stored as 34 12 00 00.
        /// AnalyzePinAndFillCfgBuffer is its only caller here.
        /// </summary>
        public int E
        {
            set
            {
                int ofs = 32;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Takes a bit index, not a mask, and stores the one-hot mask at byte 36: index 0 gives
        /// 0x01 and index 5 gives 0x20. An index of 8 or more shifts past the byte, and the
        /// unchecked cast then yields 0 (1 &lt;&lt; 8 = 256 becomes 0).
        /// </summary>
        public byte MaskE
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[36] = (byte) ( 1 << value );
            }
        }

        /// <summary>
        /// Address of the X input, at offsets 24–27, written in the same four-byte pattern as E.
        /// </summary>
        public int X
        {
            set
            {
                int ofs = 24;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Each Y output takes a five-byte slot, a four-byte address followed by a one-byte mask:
        /// Y1 at 51–55, Y2 at 56–60, Y3 at 61–65 and Y4 at 66–70.
        /// </summary>
        public int Y1
        {
            set
            {
                int ofs = 51;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Like MaskE, this takes a bit index, so writing 0 stores 0x01 at byte 55, not zero.
        /// </summary>
        public byte MaskY1
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[55] = (byte) ( 1 << value );
            }
        }

        public int Y2
        {
            set
            {
                int ofs = 56;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Mask byte for Y2, at byte 60, directly after its four address bytes.
        /// </summary>
        public byte MaskY2
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[60] = (byte) ( 1 << value );
            }
        }

        public int Y3
        {
            set
            {
                int ofs = 61;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Mask byte for Y3, at byte 65.
        /// </summary>
        public byte MaskY3
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[65] = (byte) ( 1 << value );
            }
        }

        public int Y4
        {
            set
            {
                int ofs = 66;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Mask byte for Y4, at byte 70, the last byte of the Y slots and the byte just before the
        /// loop count.
        /// </summary>
        public byte MaskY4
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[70] = (byte) ( 1 << value );
            }
        }

        /// <summary>
        /// Xp address field, at offsets 28–31. AnalyzePinAndFillCfgBuffer fills it with either the
        /// real Xp pin address or the dummy zero address.
        /// </summary>
        public int Xp
        {
            set
            {
                int ofs = 28;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Xc address field, at offsets 42–45, which lie between Action's mask at 41 and Ec at 46.
        /// </summary>
        public int Xc
        {
            set
            {
                int ofs = 42;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        /// <summary>
        /// Holds the address of the Inv pin, despite its name, at offsets 37–40; its mask follows
        /// at 41.
        /// </summary>
        public int Action
        {
            set
            {
                int ofs = 37;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        public byte MaskAction
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[41] = (byte) ( 1 << value );
            }
        }

        /// <summary>
        /// Ec address field, at 46–49, with its mask at byte 50.
        /// </summary>
        public int Ec
        {
            set
            {
                int ofs = 46;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
                PrimitiveModule.ConfigurationBuffer[ofs + 2] = b[2];
                PrimitiveModule.ConfigurationBuffer[ofs + 3] = b[3];
            }
        }

        public byte MaskEc
        {
            set
            {
                PrimitiveModule.ConfigurationBuffer[50] = (byte) ( 1 << value );
            }
        }

        /// <summary>
        /// Two bytes at 71–72, the last field this class writes. The getter reads back the same
        /// offset with ToUInt16, so a round trip keeps the value. ROnOffLoopMilliseconds multiplies
        /// by this value + 1.
        /// </summary>
        public UInt16 ROnOffLoopCycles
        {
            set
            {
                int ofs = 71;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.ConfigurationBuffer[ofs + 0] = b[0];
                PrimitiveModule.ConfigurationBuffer[ofs + 1] = b[1];
            }
            get
            {
                return BitConverter.ToUInt16( PrimitiveModule.ConfigurationBuffer, 71 );
            }
        }

        #endregion

        #region Properties
        /// <summary>
        /// Returning true makes the block expose the list that GetProperties builds.
        /// </summary>
        public override bool HasProperties()
        {
            return true;
        }
        #endregion

        #region Setpoints

        /// <summary>
        /// Signed 16-bit default at bytes 0–1 of DefaultSetpointBuffer; FieldSetpointBuffer is
        /// never touched here. The getter copies the two bytes into a new array and converts from
        /// index 0, which gives the same result as reading at the offset directly.
        /// </summary>
        public Int16 Sp
        {
            set
            {
                int ofs = 0;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.DefaultSetpointBuffer[ofs + 0] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[ofs + 1] = b[1];
            }
            get
            {
                int ofs = 0;
                return BitConverter.ToInt16( new byte[] { PrimitiveModule.DefaultSetpointBuffer[ofs + 0], PrimitiveModule.DefaultSetpointBuffer[ofs + 1] }, 0 );
            }
        }

        /// <summary>
        /// Bytes 2–3. The Diff HMI node (setpoints address + 2) and the D property (setpoint
        /// address 2) both point at this value.
        /// </summary>
        public Int16 Bp
        {
            set
            {
                int ofs = 2;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.DefaultSetpointBuffer[ofs + 0] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[ofs + 1] = b[1];
            }
            get
            {
                int ofs = 2;
                return BitConverter.ToInt16( new byte[] { PrimitiveModule.DefaultSetpointBuffer[ofs + 0], PrimitiveModule.DefaultSetpointBuffer[ofs + 1] }, 0 );
            }
        }

        /// <summary>
        /// Bytes 4–5; bytes 6 and 7 of the setpoint buffers are not written by any member of this
        /// class.
        /// </summary>
        public Int16 Spinv
        {
            set
            {
                int ofs = 4;
                byte[] b = BitConverter.GetBytes( value );
                PrimitiveModule.DefaultSetpointBuffer[ofs + 0] = b[0];
                PrimitiveModule.DefaultSetpointBuffer[ofs + 1] = b[1];
            }
            get
            {
                int ofs = 4;
                return BitConverter.ToInt16( new byte[] { PrimitiveModule.DefaultSetpointBuffer[ofs + 0], PrimitiveModule.DefaultSetpointBuffer[ofs + 1] }, 0 );
            }
        }

        /// <summary>
        /// Bit 0 of byte 8. Y2Man, Y3Man and Y4Man use bits 1, 2 and 3, and these match the Bit
        /// values 0–3 given to the Y1man–Y4man HMI nodes at setpoints address + 8. Each setter
        /// clears only its own bit.
        /// </summary>
        public Boolean Y1Man
        {
            set
            {
                if( value ) PrimitiveModule.DefaultSetpointBuffer[8] |= 0x01;
                else PrimitiveModule.DefaultSetpointBuffer[8] &= 0xFE;
            }
            get
            {
                return ( PrimitiveModule.DefaultSetpointBuffer[8] & 1 ) == 1;
            }
        }

        public Boolean Y2Man
        {
            set
            {
                if( value ) PrimitiveModule.DefaultSetpointBuffer[8] |= 0x02;
                else PrimitiveModule.DefaultSetpointBuffer[8] &= 0xFD;
            }
            get
            {
                return ( PrimitiveModule.DefaultSetpointBuffer[8] & 2 ) == 2;
            }
        }

        public Boolean Y3Man
        {
            set
            {
                if( value ) PrimitiveModule.DefaultSetpointBuffer[8] |= 0x04;
                else PrimitiveModule.DefaultSetpointBuffer[8] &= 0xFB;
            }
            get
            {
                return ( PrimitiveModule.DefaultSetpointBuffer[8] & 4 ) == 4;
            }
        }

        public Boolean Y4Man
        {
            set
            {
                if( value ) PrimitiveModule.DefaultSetpointBuffer[8] |= 0x08;
                else PrimitiveModule.DefaultSetpointBuffer[8] &= 0xF7;
            }
            get
            {
                return ( PrimitiveModule.DefaultSetpointBuffer[8] & 8 ) == 8;
            }
        }

        /// <summary>
        /// Bit 0 of byte 9. The AutoMan HMI node reads this bit and shows it as AUTO when it is 1
        /// and MAN when it is 0.
        /// </summary>
        public Boolean Auto
        {
            set
            {
                if( value ) PrimitiveModule.DefaultSetpointBuffer[9] |= 0x01;
                else PrimitiveModule.DefaultSetpointBuffer[9] &= 0xFE;
            }
            get
            {
                return ( PrimitiveModule.DefaultSetpointBuffer[9] & 1 ) == 1;
            }
        }

        #endregion

        #region ROnOff Specific methods

        /// <summary>
        /// Loop period is PLCCycle() × (Cycles + 1) × (ROnOffLoopCycles + 1). With the constructor
        /// defaults Cycles = 0 and ROnOffLoopCycles = 49, a PLCCycle() of 10 gives 10 × 1 × 50 =
        /// 500 ms. GenerateHMINode derives its sampling times from this value.
        /// </summary>
        public int ROnOffLoopMilliseconds()
        {
            return ( PLCCycle() * ( Cycles + 1 ) * ( ROnOffLoopCycles + 1 ) );
        }

        #endregion

        #region Ctor

		/// <summary>
		/// The buffers are allocated first because every property setter below indexes into them;
		/// assigning Sp, ROnOffLoopCycles and the others before allocation would fail.
		/// </summary>
		public ROnOffBlockWce(): base()
		{
            // ISC
			PrimitiveModule.ISC = ( int ) PrimitiveISC.Values.RONOFF;

            // Buffers
            PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            // Both setpoint buffers share the SP_BUFFER length, which the Setpoints HMI node also
            // uses as its Len.
            PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            // Allocated with the same length but left all zero; the setpoint defaults below go
            // only into DefaultSetpointBuffer.
            PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];

            // Marshalling
            EURange = EU.Ranges.TEMPERATURE_A;

            // Filters
            Mask = 0;
            MaskAddress = 0;

            // Standard Cycle Time (constant)
            ROnOffLoopCycles = 49;

            // Standard Task Cycle Time
            Cycles = 0;
            // Together with Cycles = 0 and ROnOffLoopCycles = 49 just above, this makes one loop
            // last 50 PLC cycles in ROnOffLoopMilliseconds.
            QuantumTime = 0;
   
            // Managing RAM block
            StackSegment = 0;
            TimeToRun = 1150;

            // Help files
            Help1 = "intro_ronoff.htm";
            Help2 = "configuration_ronoff.htm";
            Help3 = "setpoints_ronoff.htm";

            // Setpoints
            Sp = 2100;
            // Setpoint defaults go into bytes 0–1 (Sp), 4–5 (Spinv) and 2–3 (Bp).
            Spinv = 2400;
            Bp = 100;
            Y1Man = false;
            Y2Man = false;
            Y3Man = false;
            Y4Man = false;
            // This sets bit 0 of byte 9, so a new block starts in AUTO with all four manual output
            // bits cleared.
            Auto = true;
		}

		#endregion

		#region HMI Serialization

        /// <summary>
        /// Builds one group node, with sub-code 0, for this block. Each child node gets the PLC ID,
        /// this block's ID and a RONOFF_SUBIDS sub-code. Hidden Y pins drop both their output node
        /// and their manual node. Some nodes take their address from a pin through FillAnalogNode
        /// or FillDigitalNode; others are pointed at fixed offsets of the setpoint or work buffer.
        /// The display columns are set last, once every child node exists.
        /// </summary>
        public override HMINodeGroup GenerateHMINode( PLC plc, Boolean page, HMI.ExportTypes type )
        {
            // Node Group
            HMINodeGroup node = new HMINodeGroup( Name );
            HMINode.HMIID_SetPLCCode( ref node.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref node.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref node.HMIID, 0 );
            node.Category = HMI.Categories.RONOFF_NODE;
            node.Syncronize = true;

            // Sampling time
            int timeSampling = Math.Min( ROnOffLoopMilliseconds() * 10, 4000 );
            timeSampling = Math.Max( 1000, timeSampling );

            // Nomenclature
            node.Info = "0";
            // The final Info depends only on CentralXp: "0" when it is set and "1" when it is
            // clear.
            if( CentralXp ) node.Info = "0";
            else node.Info = "1";

            // Xaml Svg
            node.Xaml = XamlCreator.GetParametrizedXaml( XamlCreator.ObjType.RONOFF, Remark );


            // X
            HMIAnalogNode nodeAnalog;
            HMIDigitalNode nodeDigital;
            // The X node is always added, read-only, with its address and type filled from the X
            // pin.
            Pin pin = GetPin( "X" );
            nodeAnalog = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode( ref nodeAnalog.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeAnalog.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeAnalog.HMIID, (int) RONOFF_SUBIDS.CODE_X );
            nodeAnalog.Export = true;
            nodeAnalog.Name = "X";
            nodeAnalog.AccessRights = HMI.AccessRights.READABLE;
            nodeAnalog.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_X" );
            nodeAnalog.SamplingTime = timeSampling;
            nodeAnalog.Code = plc.Code;
            FillAnalogNode( ref nodeAnalog, ref pin );
            CodeBlock.FillBlockAnalogNodeXaml( nodeAnalog, type, this );
            node.AddNode( nodeAnalog );


            // Y1
            pin = GetPin( "Y1" );
            // A hidden pin here means Steps is below this output's number, so the node is left
            // out.
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y1 );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y1";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y1" );
                nodeDigital.Code = plc.Code;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE;
                nodeDigital.SamplingTime = timeSampling;
                FillDigitalNode( ref nodeDigital, ref pin );
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y2
            pin = GetPin( "Y2" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y2 );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y2";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y2" );
                nodeDigital.Code = plc.Code;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE;
                nodeDigital.SamplingTime = timeSampling;
                FillDigitalNode( ref nodeDigital, ref pin );
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y3
            pin = GetPin( "Y3" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y3 );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y3";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y3" );
                nodeDigital.Code = plc.Code;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE;
                nodeDigital.SamplingTime = timeSampling;
                FillDigitalNode( ref nodeDigital, ref pin );
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y4
            pin = GetPin( "Y4" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y4 );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y4";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y4" );
                nodeDigital.Code = plc.Code;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE;
                nodeDigital.SamplingTime = timeSampling;
                FillDigitalNode( ref nodeDigital, ref pin );
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Err
            pin = GetPin( "X" );
            // The error value is read from work-buffer offset 30, the same offset as the Err
            // property. It is not exported, and its range comes from the X pin type's min and max
            // tables.
            nodeAnalog = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode( ref nodeAnalog.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeAnalog.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeAnalog.HMIID, (int) RONOFF_SUBIDS.CODE_ERR );
            nodeAnalog.Export = false;
            nodeAnalog.Name = "Err";
            nodeAnalog.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_ERROR" );
            nodeAnalog.Code = plc.Code;
            nodeAnalog.AccessRights = HMI.AccessRights.READABLE;
            FillAnalogNode( ref nodeAnalog, ref pin );
            nodeAnalog.Address = PrimitiveModule.WorkingBufferAddress + 30;
            nodeAnalog.MinValue = Pin.MinValues[(int) pin.Type];
            nodeAnalog.MaxValue = Pin.MaxValues[(int) pin.Type];
            nodeAnalog.SamplingTime = timeSampling;
            CodeBlock.FillBlockAnalogNodeXaml( nodeAnalog, type, this );
            node.AddNode( nodeAnalog );


            // Xp
            pin = GetPin( "Xp" );
            // The condition is inverted compared with the Y nodes: the writable Xp node exists
            // only while the Xp pin is hidden. It then targets setpoint offset 0, the same address
            // as the Xp property, and it samples at twice the base time.
            if( pin.Hide )
            {
                nodeAnalog = new HMIAnalogNode();
                HMINode.HMIID_SetPLCCode( ref nodeAnalog.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeAnalog.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeAnalog.HMIID, (int) RONOFF_SUBIDS.CODE_XP );
                nodeAnalog.Export = true;
                nodeAnalog.Name = "Xp";
                nodeAnalog.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_XP" );
                nodeAnalog.Code = plc.Code;
                nodeAnalog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                FillAnalogNode( ref nodeAnalog, ref pin );
                nodeAnalog.Address = PrimitiveModule.SetpointsBufferAddress;
                nodeAnalog.SamplingTime = timeSampling * 2;
                CodeBlock.FillBlockAnalogNodeXaml( nodeAnalog, type, this );
                node.AddNode( nodeAnalog );
            }

            // Filtered X
            pin = GetPin( "X" );
            // The filtered X value is read from work-buffer offset 28, matching the Xwp property,
            // at twice the base sampling time.
            nodeAnalog = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode( ref nodeAnalog.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeAnalog.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeAnalog.HMIID, (int) RONOFF_SUBIDS.CODE_XWP );
            nodeAnalog.Export = true;
            nodeAnalog.Name = "Xwp";
            nodeAnalog.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_XWP" );
            nodeAnalog.Code = plc.Code;
            nodeAnalog.AccessRights = HMI.AccessRights.READABLE;
            FillAnalogNode( ref nodeAnalog, ref pin );
            nodeAnalog.Address = PrimitiveModule.WorkingBufferAddress + 28;
            nodeAnalog.SamplingTime = timeSampling * 2;
            CodeBlock.FillBlockAnalogNodeXaml( nodeAnalog, type, this );
            node.AddNode( nodeAnalog );


            // D
            nodeAnalog = new HMIAnalogNode();
            HMINode.HMIID_SetPLCCode( ref nodeAnalog.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeAnalog.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeAnalog.HMIID, (int) RONOFF_SUBIDS.CODE_DIFF );
            nodeAnalog.Export = true;
            nodeAnalog.Name = "Diff";
            nodeAnalog.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_DIFF" );
            nodeAnalog.Code = plc.Code;
            nodeAnalog.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
            FillAnalogNode( ref nodeAnalog, ref pin );
            nodeAnalog.Address = PrimitiveModule.SetpointsBufferAddress + 2;
            nodeAnalog.MinValue = 0.0;
            nodeAnalog.MaxValue = 8191.0;
            nodeAnalog.SamplingTime = timeSampling;
            CodeBlock.FillBlockAnalogNodeXaml( nodeAnalog, type, this );
            node.AddNode( nodeAnalog );


            // Y1man
            pin = GetPin( "Y1" );
            if( !pin.Hide )
            {
                // Manual overrides are writable bits in setpoint byte 8; Address and Bit are set
                // after FillDigitalNode so that the pin's own address does not remain.
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y1MAN );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y1man";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y1MAN" );
                nodeDigital.Code = plc.Code;
                FillDigitalNode( ref nodeDigital, ref pin );
                nodeDigital.Address = PrimitiveModule.SetpointsBufferAddress + 8;
                nodeDigital.Bit = 0;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                nodeDigital.SamplingTime = timeSampling;
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y2man
            pin = GetPin( "Y2" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y2MAN );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y2man";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y2MAN" );
                nodeDigital.Code = plc.Code;
                FillDigitalNode( ref nodeDigital, ref pin );
                nodeDigital.Address = PrimitiveModule.SetpointsBufferAddress + 8;
                nodeDigital.Bit = 1;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                nodeDigital.SamplingTime = timeSampling;
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y3man
            pin = GetPin( "Y3" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y3MAN );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y3man";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y3MAN" );
                nodeDigital.Code = plc.Code;
                FillDigitalNode( ref nodeDigital, ref pin );
                nodeDigital.Address = PrimitiveModule.SetpointsBufferAddress + 8;
                nodeDigital.Bit = 2;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                nodeDigital.SamplingTime = timeSampling;
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // Y4man
            pin = GetPin( "Y4" );
            if( !pin.Hide )
            {
                nodeDigital = new HMIDigitalNode();
                HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
                HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
                HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_Y4MAN );
                nodeDigital.Export = true;
                nodeDigital.Name = "Y4man";
                nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_Y4MAN" );
                nodeDigital.Code = plc.Code;
                FillDigitalNode( ref nodeDigital, ref pin );
                nodeDigital.Address = PrimitiveModule.SetpointsBufferAddress + 8;
                nodeDigital.Bit = 3;
                nodeDigital.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
                nodeDigital.SamplingTime = timeSampling;
                CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
                node.AddNode( nodeDigital );
            }


            // AutoMan
            nodeDigital = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_AM );
            nodeDigital.Export = true;
            nodeDigital.Name = "AutoMan";
            nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_AUTOSTATE" );
            nodeDigital.Code = plc.Code;
            nodeDigital.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
            nodeDigital.Type = Pin.Types.BOOL;
            nodeDigital.CanonicalType = Pin.Types.AUTOMAN;
            nodeDigital.ZeroText = "MAN";
            nodeDigital.OneText = "AUTO";
            nodeDigital.Address = PrimitiveModule.SetpointsBufferAddress + 9;
            nodeDigital.Bit = 0;
            nodeDigital.SamplingTime = timeSampling * 4;
            CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
            node.AddNode( nodeDigital );


            // The state (enable/disable E pin)
            pin = GetPin( "E" );
            // Shows the E pin's current address and bit. For a hidden E these are the dummy-true
            // location once AnalyzePinAndFillCfgBuffer has run.
            nodeDigital = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_E );
            nodeDigital.Export = true;
            nodeDigital.Name = "State";
            nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_STATE" );
            nodeDigital.Code = plc.Code;
            nodeDigital.AccessRights = HMI.AccessRights.READABLE;
            nodeDigital.Type = Pin.Types.BOOL;
            nodeDigital.CanonicalType = Pin.Types.AUTOMAN;
            nodeDigital.ZeroText = "Disable";
            nodeDigital.OneText = "Enable";
            nodeDigital.Address = pin.AbsoluteAddress;
            nodeDigital.Bit = pin.Bit;
            nodeDigital.SamplingTime = timeSampling;
            CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
            node.AddNode( nodeDigital );


            // The action (Inverse)
            pin = GetPin( "Inv" );
            // Read-only view of the Inv pin, labelled Direct for 0 and Inverse for 1.
            nodeDigital = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_INV );
            nodeDigital.Export = true;
            nodeDigital.Name = "Inv";
            nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_INV" );
            nodeDigital.Code = plc.Code;
            nodeDigital.AccessRights = HMI.AccessRights.READABLE;
            nodeDigital.Type = Pin.Types.BOOL;
            nodeDigital.CanonicalType = Pin.Types.AUTOMAN;
            nodeDigital.ZeroText = "Direct";
            nodeDigital.OneText = "Inverse";
            nodeDigital.Address = pin.AbsoluteAddress;
            nodeDigital.Bit = pin.Bit;
            nodeDigital.SamplingTime = timeSampling;
            CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
            node.AddNode( nodeDigital );


            // EC
            pin = GetPin( "EC" );
            // Built like the State node, but with Export set to false.
            nodeDigital = new HMIDigitalNode();
            HMINode.HMIID_SetPLCCode( ref nodeDigital.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeDigital.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeDigital.HMIID, (int) RONOFF_SUBIDS.CODE_EC );
            nodeDigital.Export = false;
            nodeDigital.Name = "EC";
            nodeDigital.Remark = App.Resources.GetString( "STRING_BLOCK_RONOFF_EC" );
            nodeDigital.Code = plc.Code;
            nodeDigital.AccessRights = HMI.AccessRights.READABLE;
            nodeDigital.Type = Pin.Types.BOOL;
            nodeDigital.CanonicalType = Pin.Types.AUTOMAN;
            nodeDigital.ZeroText = "Correct";
            nodeDigital.OneText = "No Correct";
            nodeDigital.Address = pin.AbsoluteAddress;
            nodeDigital.Bit = pin.Bit;
            nodeDigital.SamplingTime = timeSampling;
            CodeBlock.FillBlockDigitalNodeXaml( nodeDigital, type, this );
            node.AddNode( nodeDigital );


            // Setpoints
            HMIBufferNode nodeBuffer = new HMIBufferNode();
            HMINode.HMIID_SetPLCCode( ref nodeBuffer.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeBuffer.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeBuffer.HMIID, (int) RONOFF_SUBIDS.CODE_SETPOINTS );
            nodeBuffer.Export = true;
            nodeBuffer.Name = "Setpoints";
            nodeBuffer.Len = SP_BUFFER;
            nodeBuffer.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
            nodeBuffer.Remark = "";
            nodeBuffer.SamplingTime = 10000;
            nodeBuffer.Code = plc.Code;
            nodeBuffer.Type = Pin.Types.HEX;
            nodeBuffer.CanonicalType = Pin.Types.HEX;
            nodeBuffer.Address = SetpointAddress;
            node.AddNode( nodeBuffer );


            // Properties
            nodeBuffer = new HMIBufferNode();
            HMINode.HMIID_SetPLCCode( ref nodeBuffer.HMIID, plc.UniqueID );
            HMINode.HMIID_SetBlockCode( ref nodeBuffer.HMIID, UniqueID );
            HMINode.HMIID_SetSubCode( ref nodeBuffer.HMIID, (int) RONOFF_SUBIDS.CODE_PROPERTIES );
            nodeBuffer.Export = true;
            nodeBuffer.Name = "Properties";
            nodeBuffer.Len = 4;
            nodeBuffer.AccessRights = HMI.AccessRights.READABLE | HMI.AccessRights.WRITABLE;
            nodeBuffer.Remark = "";
            nodeBuffer.SamplingTime = 10000;
            nodeBuffer.Code = plc.Code;
            nodeBuffer.Type = Pin.Types.HEX;
            nodeBuffer.CanonicalType = Pin.Types.HEX;
            nodeBuffer.Address = PrimitiveModule.WorkingBufferAddress + 18;
            node.AddNode( nodeBuffer );


            // Set
            node.Remark = Remark;
            // With an empty remark, the group is labelled with the block name instead.
            if( node.Remark == "" ) node.SetDisplayString( node.Name, page );
            else node.SetDisplayString( node.Remark, page );

            // Add Blanks
            foreach( HMINode hmi in node.Nodes )
            {
                // s is taken before DisplayString is replaced. StartData1 is then 40 or 20 minus
                // its length; a 12-character string gives 28 on a page and 8 otherwise, and
                // anything longer than the width gives a negative value.
                String s = hmi.GetStandardDisplayString();
                hmi.DisplayString = hmi.Name;
                if( page ) hmi.StartData1 = 40 - s.Length;
                else hmi.StartData1 = 20 - s.Length;
            }

            // Return
            return node;
        }

        #endregion

        #region Components

        /// <summary>
        /// ROnOff Block
        /// </summary>
        /// <returns></returns>
        public static ROnOffBlockWce CreateForLibrary ()
		{
			ROnOffBlockWce block;

			// Builds the library template: pins are added first because Steps and the Hide
			// assignments below look pins up by name.
			block=new ROnOffBlockWce();
			block.Pins=new ArrayList();
            block.Pins.Clear();
            block.Pins.Add( new Pin( "X", Pin.Types.FLOAT, false, 1, 0, Pin.PinType.PIN ) );
            block.Pins.Add( new Pin( "Xp", Pin.Types.FLOAT, false, 0, 0, Pin.PinType.PIN ) );
            block.Pins.Add( new Pin( "Xc", Pin.Types.FLOAT, false, 3, 2, Pin.PinType.PIN ) );

			block.Pins.Add( new Pin( "E", Pin.Types.BOOL, false, 3, 0, Pin.PinType.PIN ) );
            block.Pins.Add( new Pin( "Inv", Pin.Types.BOOL, false, 0, 4, Pin.PinType.PIN ) );
            block.Pins.Add( new Pin( "Ec", Pin.Types.BOOL, false, 3, 5, Pin.PinType.PIN ) );

			// The Y outputs are the only pins created with the third constructor argument set to
			// true.
			block.Pins.Add( new Pin( "Y1", Pin.Types.BOOL, true, 0, 6, Pin.PinType.PIN ) );
			block.Pins.Add( new Pin( "Y2", Pin.Types.BOOL, true, 1, 6, Pin.PinType.PIN ) );
			block.Pins.Add( new Pin( "Y3", Pin.Types.BOOL, true, 2, 6, Pin.PinType.PIN ) );
			block.Pins.Add( new Pin( "Y4", Pin.Types.BOOL, true, 3, 6, Pin.PinType.PIN ) );

            // Gives the Inv pin no unit and DIR/INV texts for its two states.
            Pin pin = block.GetPin( "Inv" );
			pin.EU="";
            pin.ZeroText="DIR";
			pin.OneText="INV";
			block.BlockShape=RalroVio.Controls.Drawable.BlockShapes.ROUNDSQUARE;
			block.Name="ROnOff?";
            // This image is replaced at once when Steps = 1 runs, so the template ends up with
            // IMG_RONOFF_G1.
            block.ImageResource = "IMG_ROnOff";
			// Leaves one stage: Y1 is shown, Y2–Y4 are hidden, and byte 21 holds 0.
			block.Steps=1;
			// Ec, Xp and Xc start hidden, which AnalyzePinAndFillCfgBuffer turns into the
			// dummy-address cases.
			block.GetPin("Ec").Hide=true;
			block.GetPin("Xp").Hide=true;
			block.GetPin("Xc").Hide=true;
			return block;
		}

		#endregion

		#region Properties Implementation

        /// <summary>
        /// Adds four entries after the base properties. Their offsets match the HMI nodes: Xp at
        /// setpoint 0, D at setpoint 2, and the read-only Err and Xwp at work-buffer offsets 30 and
        /// 28.
        /// </summary>
        public override ArrayList GetProperties()
        {
            // Create Properties
            ArrayList list = new ArrayList();

			list.AddRange( base.GetProperties() );

			Property prop;
			
			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "Xp";
			prop.Address = 0;
			prop.Type = Pin.Types.FLOAT;
			prop.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_XP");
			list.Add( prop );

			prop = new Property();
			prop.MemoryArea = Property.MemoryAreas.SETPOINT_AREA;
			prop.Name = "D";
			prop.Address = 2;
			prop.Type = Pin.Types.FLOAT;
			prop.Remark = App.Resources.GetString("STRING_BLOCK_RONOFF_BP");
			list.Add( prop );

			prop=new Property();
			prop.MemoryArea=Property.MemoryAreas.WORKBUFFER_AREA;
			prop.Name="Err";
			prop.Address=30;
			prop.Type=Pin.Types.FLOAT;
			prop.ReadOnly=true;
			prop.Remark=App.Resources.GetString("STRING_BLOCK_RONOFF_ERROR");
			list.Add( prop );

			prop=new Property();
			prop.MemoryArea=Property.MemoryAreas.WORKBUFFER_AREA;
			prop.Name="Xwp";
			prop.Address=28;
			prop.Type=Pin.Types.FLOAT;
			prop.ReadOnly=true;
			prop.Remark=App.Resources.GetString("STRING_BLOCK_RONOFF_XWP");
			list.Add( prop );
			            
            return list;
        }

        #endregion

        #region Compilation

        /// <summary>
        /// Fills the configuration buffer from the pins at compile time. Steps must already be
        /// stored in byte 21, because it decides which Y slots are filled. Hidden Xp, Ec, Xc and E
        /// pins have their AbsoluteAddress, and for Ec and E also their Bit, rewritten to dummy
        /// locations, so this method changes pins as well as the buffer.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            X = GetPin( "X" ).AbsoluteAddress;

			// Every Y slot is reset first, so outputs above Steps keep address 0; mask index 0
			// stores 0x01, not zero.
			MaskY1=0;
			MaskY2=0;
			MaskY3=0;
			MaskY4=0;
			Y1=0;
			Y2=0;
			Y3=0;
			Y4=0;

			Pin pin;
			// Steps reads the low bits of byte 21, for example Steps = 2 fills the Y1 and Y2 slots
			// only.
			if( Steps >= 1 ) 
            {
                pin = GetPin( "Y1" );
                Y1=pin.AbsoluteAddress;
                MaskY1=pin.Bit;
            } 
            if( Steps >= 2 ) 
            {
                pin = GetPin( "Y2" );
                Y2=pin.AbsoluteAddress;
                MaskY2=pin.Bit;
            } 
            if( Steps >= 3 ) 
            {
                pin = GetPin( "Y3" );
                Y3=pin.AbsoluteAddress;
                MaskY3=pin.Bit;
            } 
            if( Steps >= 4 ) 
            {
                pin = GetPin( "Y4" );
                Y4=pin.AbsoluteAddress;
                MaskY4=pin.Bit;
            } 

			// Action and its mask come from the Inv pin.
			Action=GetPin( "Inv" ).AbsoluteAddress;
			MaskAction=GetPin("Inv").Bit;

			pin = GetPin( "Xp" );
            // A hidden Xp clears bit 0 of byte 20 and reads the dummy zero address; a visible Xp
            // sets bit 0 and uses its own address.
            if( pin.Hide )
            {
                PrimitiveModule.ConfigurationBuffer[20] &= 0xFE;
                pin.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
                Xp = pin.AbsoluteAddress;
            }
            else
            {
                PrimitiveModule.ConfigurationBuffer[20] |= 0x01;
                Xp = pin.AbsoluteAddress;
            }

			// If central Xp use AbsoluteAddress
			pin = GetPin( "Ec" );
            Pin pinc = GetPin( "Xc" );
			// Both hidden: Ec reads the dummy-false bit and Xc the dummy zero address.
			if( pin.Hide && pinc.Hide ) 
			{
				pin.AbsoluteAddress=CodeBlock.DummyFalseAddress;
				pin.Bit=CodeBlock.DummyFalseBit;
				pinc.AbsoluteAddress = CodeBlock.DummyShortZeroAddress;
				Ec=pin.AbsoluteAddress;
				MaskEc=pin.Bit;
				Xc=pinc.AbsoluteAddress;
			} 
			else if( pin.Hide && !pinc.Hide )
			{
				// Only Ec hidden: Ec reads the dummy-true bit while Xc keeps its real address.
				pin.AbsoluteAddress=CodeBlock.DummyTrueAddress;
				pin.Bit=CodeBlock.DummyTrueBit;
				Ec=pin.AbsoluteAddress;
				MaskEc=pin.Bit;
				Xc=pinc.AbsoluteAddress;
			}
			else
			{
				// Ec visible: both keep their own addresses and Ec its own bit, whether or not Xc
				// is hidden.
				Ec=pin.AbsoluteAddress;
				MaskEc=pin.Bit;
				Xc=pinc.AbsoluteAddress;
			}

			pin=GetPin("E");
			// A hidden E is pointed at the dummy-true bit before its address and mask are stored.
			if( pin.Hide ) 
			{
				pin.AbsoluteAddress=CodeBlock.DummyTrueAddress;
				pin.Bit=CodeBlock.DummyTrueBit;
			} 
			E=pin.AbsoluteAddress;
			MaskE=pin.Bit;
			
		}

        #endregion

        #region Simulation

        /// <summary>
        /// Simulation step: copies the X pin's value into Xp and Xc and into every pin that
        /// enumerating them yields. For each such pin that belongs to another block, that block's
        /// FillPinsbyHMI is called in turn.
        /// </summary>
        public override void FillPinsbyHMI()
        {
			Pin pinX=GetPin("X");
            Pin pinxp = GetPin( "Xp" );

			SketchBlock.FillPinByPin(pinxp,pinX);
			foreach(Pin pin in pinxp)
			{
				SketchBlock.FillPinByPin(pin,pinX);
				if(pin.Parent != this)
					pin.Parent.FillPinsbyHMI();
			}

			Pin pinxc = GetPin( "Xc" );
			SketchBlock.FillPinByPin(pinxc,pinX);
			foreach(Pin pin in pinxc)
			{
				SketchBlock.FillPinByPin(pin,pinX);
				if(pin.Parent != this)
					pin.Parent.FillPinsbyHMI();
			}
		}

        #endregion
    }
}
