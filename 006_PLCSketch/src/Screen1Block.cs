/*
 * Models a screen block whose flags, coordinates and variable addresses live in a 43-byte
 * ConfigurationBuffer on its PrimitiveModule, while its texts are encoded separately into
 * DefaultSetpointBuffer. Nearly every property is a view onto given bits or bytes of that array,
 * so the properties keep no state of their own and several flags share one byte. CreateForLibrary
 * builds a preset with five pins wired to fixed absolute addresses and a sample layout.
 * AnalyzePinAndFillCfgBuffer copies pin addresses and bit masks into the buffer, encodes the
 * strings as a terminated text table and takes an execution slot from a counter shared by all
 * screens. GetConfigurationBuffer returns a copy of the buffer with the unused trailing sections
 * cut off.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;



using LorleLor.IO;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;

namespace PLCSketch
{
    /// <summary>
    /// Rappresenta il blocco di codice specializzato per i modelli 01.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class ScreenX : CodeBlock 
     {
        /// <summary>
        /// Counter shared by every ScreenX-derived instance. It is read and post-incremented in
        /// AnalyzePinAndFillCfgBuffer to hand out execution slots 0, 1, 2 and so on. As a Byte, ++
        /// wraps from 255 back to 0 in the default unchecked context.
        /// </summary>
        public static Byte ExecOrders = 0;
     }

    /// <summary>
    /// Concrete screen whose flags, coordinates and addresses all live in
    /// PrimitiveModule.ConfigurationBuffer, so the properties below only read and write slices of
    /// that array.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Screen1Block : ScreenX 
    {
        #region Variables and Constants

        /// <summary>
        /// Configuration buffer size: 43 bytes, indices 0 to 42. The highest index written below is
        /// 42 (Var3X), and GetConfigurationBuffer trims downward from this length.
        /// </summary>
        private const int CONFIG_BUFFER = 43;
        /// <summary>
        /// The setpoint buffers start empty. AnalyzePinAndFillCfgBuffer later replaces
        /// DefaultSetpointBuffer with the encoded text table.
        /// </summary>
        private const int SP_BUFFER = 0;


        /// <summary>
        /// These eight strings are kept on the object under BinSerializable ids 300 to 307 rather
        /// than in ConfigurationBuffer. AnalyzePinAndFillCfgBuffer encodes them into
        /// DefaultSetpointBuffer.
        /// </summary>
        [BinSerializable(300)]
        public string Title;

        [BinSerializable(301)]
        public string DescriptionV1;

        [BinSerializable(302)]
        public string DescriptionV2;

        /// <summary>
        /// Holds up to four labels separated by ';' or ','. Five or more make the V3 text section
        /// empty, and exactly four set V3FoursStates.
        /// </summary>
        [BinSerializable(303)]
        public string DescriptionV3;

        /// <summary>
        /// State texts are emitted as an OFF/ON pair separated by 0xFE, with the shorter one
        /// space-padded to the longer one's length.
        /// </summary>
        [BinSerializable(304)]
        public string DescriptionState1OFF;

        [BinSerializable(305)]
        public string DescriptionState1ON;

        [BinSerializable(306)]
        public string DescriptionState2OFF;

        [BinSerializable(307)]
        public string DescriptionState2ON;


        #endregion

        #region Constructors

        public Screen1Block()
        {
            // The buffers must be allocated before any property below is used, since every flag,
            // coordinate and address property indexes straight into ConfigurationBuffer.
            this.PrimitiveModule.ISC = 48;
            this.PrimitiveModule.ConfigurationBuffer = new byte[CONFIG_BUFFER];
            this.PrimitiveModule.DefaultSetpointBuffer = new byte[SP_BUFFER];
            this.PrimitiveModule.FieldSetpointBuffer = new byte[SP_BUFFER];
            this.Cycles = 0;
            this.QuantumTime = 0;
            this.StackSegment = 0;
            this.TimeToRun = 500; //5 secondi
            this.Help1 = "";
            this.Help2 = "";
            this.Help3 = "";

            this.Title = "";
            this.DescriptionV1 = "";
            this.DescriptionV2 = "";
            this.DescriptionV3 = "";

            // With both texts of a pair empty, the encoder would emit only 0xFE 0xFF. These
            // defaults give each state a visible label.
            this.DescriptionState1OFF = "OFF";
            this.DescriptionState2OFF = "OFF";
            this.DescriptionState1ON = "ON";
            this.DescriptionState2ON = "ON";

            this.StartColor = Color.LightGreen;
            this.EndColor = Color.White;
        }
        #endregion

        #region Library directive

        /// <summary>
        /// Crea il blocco per la libreria.
        /// </summary>
        /// <returns></returns>
        public static Screen1Block CreateForLibrary()
        {
            // Builds the library preset: five pins at absolute addresses 1 to 5, the A4Screen
            // shape, a sample layout, and V2 made editable within 1800 to 2800.
            Screen1Block block = new Screen1Block
            {
                Pins = new ArrayList()
            };

            block.Pins.Clear();

            //qui cablo i pin direttamente all'indirizzo assoluto perché non ho un DataModel
            block.Pins.Add(new Pin("V1", Pin.Types.OUTPUT, false, 1, 0));
            block.Pins.Add(new Pin("V2", Pin.Types.OUTPUT, false, 2, 0));
            // V3 is the only plain INPUT pin. S1 and S2 are INPUT_BOOL, and their Bit property
            // later feeds MaskState1 and MaskState2.
            block.Pins.Add(new Pin("V3", Pin.Types.INPUT, false, 3, 0));
            block.Pins.Add(new Pin("S1", Pin.Types.INPUT_BOOL, false, 4, 0));
            block.Pins.Add(new Pin("S2", Pin.Types.INPUT_BOOL, false, 5, 0));

            block.BlockShape = Drawable.BlockShapes.A4Screen;
            // Pin visibility matches the Use flags set below: V3 and S2 are hidden, matching UseV3
            // and UseS2 false, and S1 is shown, matching UseS1 true.
            Pin p = block.GetPin("V3");
            p.Hide = true;

            Pin p2 = block.GetPin("S1");
            p2.Hide = false;

            Pin p3 = block.GetPin("S2");
            p3.Hide = true;

            // The chained assignment runs right to left, setting UseS1, then UseV2, then UseV1.
            // The UseV2 and UseV1 setters clear ModifyV2 and ModifyV1 as a side effect.
            block.UseV1 = block.UseV2 = block.UseS1 = true;
            block.UseV3 = block.UseS2 = false;

            // DescriptionY 1 is stored inverted as 9 - 1 = 8 in byte 15 and reads back as 1.
            block.DescriptionX = 1;
            block.DescriptionY = 1;
            block.Title = "ROOM 1";

            // Var1Y 6 goes into the low nibble of byte 19 as 9 - 6 = 3.
            block.Var1X = 4;
            block.Var1Y = 6;

            block.Var2X = 43;
            block.Var2Y = 8;

            block.VarState1X = 1;
            block.VarState1Y = 8;

            block.VarState2X = 40;
            block.VarState2Y = 8;

            block.Var3X = 50;
            block.Var3Y = 2;

            block.DescriptionV1 = "T:";
            block.DescriptionV2 = "SP:";

            block.DescriptionState1OFF = "OFF";
            block.DescriptionState2OFF = "OFF";
            block.DescriptionState1ON = "ON";
            block.DescriptionState2ON = "ON";
            // Three labels, so V3FoursStates would be cleared when the text table is built. With
            // UseV3 false this string is not encoded at all.
            block.DescriptionV3 = "OFF;ON;SBY";
            
            block.Var1Large = true;
            block.Var2Large = false;
            block.ShowUMV1 = true;
            block.ShowUMV2 = true;

            block.ShowIconS1 = true;
            block.ShowIconV1 = true;
            block.ShowIconV2 = false; 

            // Written as signed 16-bit values into bytes 25-26 and 27-28.
            block.V2Min = 1800;
            block.V2Max = 2800;
            // This must come after UseV2 is set. Assigning UseV2 = true clears the ModifyV2 bit,
            // so reversing the order would leave V2 not editable.
            block.ModifyV2 = true;
            block.Name = "Menu?";
            block.ImageResource = "IMG_SCREEN1";
            block.Identifier = 125;

            return block;
        }

        #endregion

        #region Bit sulle variabili

        /// <summary>
        /// Write-only. The pin address is cut to its first two BitConverter bytes and stored in
        /// bytes 17-18, low byte first on little-endian hosts. For example, 0x1234 is stored as
        /// 0x34, 0x12, and anything above 65535 loses its upper bytes.
        /// </summary>
        public int AddressV1
        {
            set
            {
                byte[] add = BitConverter.GetBytes(value);
                int start = 17;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = add[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = add[1];
            }
        }

        /// <summary>
        /// Same 16-bit encoding into bytes 21-22. These bytes are dropped by GetConfigurationBuffer
        /// when V2, S1, S2 and V3 are all unused.
        /// </summary>
        public int AddressV2
        {
            set
            {
                byte[] add = BitConverter.GetBytes(value);
                int start = 21;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = add[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = add[1];
            }
        }

        /// <summary>
        /// Bytes 39-40 open the V3 tail section, which is removed when UseV3 is false.
        /// </summary>
        public int AddressV3
        {
            set
            {
                byte[] add = BitConverter.GetBytes(value);
                int start = 39;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = add[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = add[1];
            }
        }

        /// <summary>
        /// Bytes 29-30. The S1 section spans 29 to 33: address, mask, Y and X.
        /// </summary>
        public int AddressState1
        {
            set
            {
                byte[] add = BitConverter.GetBytes(value);
                int start = 29;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = add[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = add[1];
            }
        }

        /// <summary>
        /// Stores a one-hot mask of the given bit number in byte 31; value 3 gives 0x08. Only 0 to
        /// 7 produce a set bit: 8 gives 1 &lt;&lt; 8 = 256, which the byte cast turns into 0.
        /// </summary>
        public Byte MaskState1
        {
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[31] = (byte)(1 << value);
            }
        }

        /// <summary>
        /// Bytes 34-35 start the S2 section, which spans 34 to 38.
        /// </summary>
        public int AddressState2
        {
            set
            {
                byte[] add = BitConverter.GetBytes(value);
                int start = 34;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = add[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = add[1];
            }
        }

        /// <summary>
        /// Same one-hot encoding as MaskState1, into byte 36.
        /// </summary>
        public Byte MaskState2
        {
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[36] = (byte)(1 << value);
            }
        }
      
        #endregion

        #region Bit di stato

        //usati tutti quanti
        public bool UseV1
        {
            // Byte 8 layout: 0x01 V1, 0x02 V2, 0x04 S1, 0x08 S2, 0x10 V3, 0x20 ModifyV3, 0x40
            // ShowIconV3, 0x80 V3FoursStates. Each accessor tests or changes only its own bit and
            // leaves the others intact.
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x01) == 0x01;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x01);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x01);
                }

                // Enabling V1 clears ModifyV1, while disabling leaves ModifyV1 unchanged. To make
                // V1 editable, ModifyV1 = true must be set after UseV1.
                if (value) this.ModifyV1 = false;
            }
        }

        public bool UseV2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x02) == 0x02;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x02);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x02);
                }

                // As with V1, switching V2 on resets ModifyV2, so any caller that wants V2
                // editable must set ModifyV2 afterwards.
                if (value) this.ModifyV2 = false;
            }
        }

        /// <summary>
        /// Besides gating the V3 text section, this bit decides whether GetConfigurationBuffer
        /// keeps anything beyond byte 38.
        /// </summary>
        public bool UseV3
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x10);
                }

                // Enabling V3 likewise clears ModifyV3, bit 0x20 of the same byte 8.
                if (value) this.ModifyV3 = false;
            }
        }

        /// <summary>
        /// Unlike the V setters, UseS1 and UseS2 change no Modify bit.
        /// </summary>
        public bool UseS1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x04) == 0x04;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x04);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x04);
            }
            }
        }

        public bool UseS2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x08) == 0x08;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x08);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x08);
                }
            }
        }

        /// <summary>
        /// AnalyzePinAndFillCfgBuffer overwrites this bit on every call when UseV3 is true, setting
        /// it only for exactly four V3 labels.
        /// </summary>
        public bool V3FoursStates //bit 7 dello status 8

        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x80) == 0x80;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x80);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x80);
                }
            }
        }


        /// <summary>
        /// Byte 9 describes V1: low 3 bits Var1Type, 0x08 ModifyV1, 0x10 Var1Large, 0x20
        /// ShowIconV1, 0x40 ShowUMV1. Byte 10 uses the same layout for V2.
        /// </summary>
        public bool ModifyV1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[9] & 0x08) == 0x08;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] | 0x08);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] & ~0x08);
                }
            }
        }

        public bool ModifyV2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[10] & 0x08) == 0x08;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] | 0x08);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] & ~0x08);
                }
            }
        }

        /// <summary>
        /// Bit 0x20, cleared whenever UseV3 is switched on.
        /// </summary>
        public bool ModifyV3
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x20) == 0x20; //è nello status 8
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x20);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x20);
                }
            }
        }

        /// <summary>
        /// Byte 11 mixes fields: low 3 bits ExecOrder, 0x08 ShowIconS1, 0x10 ShowIconS2, 0x40
        /// ModifyS1, 0x80 ModifyS2.
        /// </summary>
        public bool ModifyS1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[11] & 0x40) == 0x40;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] | 0x40);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] & ~0x40);
                }
            }
        }

        public bool ModifyS2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[11] & 0x80) == 0x80;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] | 0x80);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] & ~0x80);
                }
            }
        }

        //password
        public bool ModifyPasswordV1
        {
            // Byte 12 holds one password bit per item: 0x01 V1, 0x02 V2, 0x04 V3, 0x08 S1, 0x10
            // S2. Bit 0x20 belongs to DisplayReverse.
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x01) == 0x01;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x01);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x01);
                }
            }
        }

        public bool ModifyPasswordV2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x02) == 0x02;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x02);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x02);
                }
            }
        }

        public bool ModifyPasswordV3
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x04) == 0x04;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x04);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x04);
                }
            }
        }

        public bool ModifyPasswordState1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x08) == 0x08;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x08);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x08);
                }
            }
        }

        public bool ModifyPasswordState2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x10);
                }
            }
        }

        public bool DisplayReverse
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[12] & 0x20) == 0x20;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] | 0x20);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[12] = (byte)(this.PrimitiveModule.ConfigurationBuffer[12] & ~0x20);
                }
            }
        }        

        public bool Var1Large
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[9] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] & ~0x10);
                }
            }
        }

        public bool Var2Large
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[10] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] & ~0x10);
                }
            }
        }

        public bool ShowUMV1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[9] & 0x40) == 0x40;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] | 0x40);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] & ~0x40);
                }
            }
        }

        public bool ShowUMV2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[10] & 0x40) == 0x40;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] | 0x40);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] & ~0x40);
                }
            }
        }

        /// <summary>
        /// When true, DescriptionV1 is not encoded and the V1 text slot becomes a lone 0xFF.
        /// </summary>
        public bool ShowIconV1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[9] & 0x20) == 0x20;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] | 0x20);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[9] = (byte)(this.PrimitiveModule.ConfigurationBuffer[9] & ~0x20);
                }
            }
        }

        public bool ShowIconV2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[10] & 0x20) == 0x20;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] | 0x20);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[10] = (byte)(this.PrimitiveModule.ConfigurationBuffer[10] & ~0x20);
                }
            }
        }

        /// <summary>
        /// Unlike ShowIconV1 and ShowIconV2, this bit does not affect the V3 text section, which
        /// depends only on UseV3 and the label count.
        /// </summary>
        public bool ShowIconV3
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[8] & 0x40) == 0x40;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] | 0x40);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[8] = (byte)(this.PrimitiveModule.ConfigurationBuffer[8] & ~0x40);
                }
            }
        }

        /// <summary>
        /// When true, the S1 OFF/ON texts are replaced by a single 0xFF in the text table.
        /// </summary>
        public bool ShowIconS1
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[11] & 0x08) == 0x08;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] | 0x08);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] & ~0x08);
                }
            }
        }

        /// <summary>
        /// When true, the S2 texts are skipped in the text table.
        /// </summary>
        public bool ShowIconS2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[11] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] & ~0x10);
                }
            }
        }

        /// <summary>
        /// Reads and writes bit 0x10 of byte 11, the same bit as ShowIconS2, so setting either one
        /// changes both.
        /// </summary>
        public bool IconTypeS2
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[11] & 0x10) == 0x10;
            }
            set
            {
                if (value)
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] | 0x10);
                }
                else
                {
                    this.PrimitiveModule.ConfigurationBuffer[11] = (byte)(this.PrimitiveModule.ConfigurationBuffer[11] & ~0x10);
                }
            }
        }

        /// <summary>
        /// A 3-bit field holding 0 to 7, which sets the upper bound on distinct screen slots.
        /// </summary>
        public int ExecOrder
        {
            get
            {
                return this.PrimitiveModule.ConfigurationBuffer[11] & 0x07;
            }
            set
            {
                // Clears the low three bits while keeping the ShowIcon and Modify bits, then ORs
                // in value & 0x07. For example, value 9 is stored as 1.
                this.PrimitiveModule.ConfigurationBuffer[11] &= 0xF8;
                this.PrimitiveModule.ConfigurationBuffer[11] |= (byte)(value & 0x07);
            }
        }

        /// <summary>
        /// Same 3-bit read-modify-write as ExecOrder, applied to byte 9 so the V1 flags above bit 2
        /// survive.
        /// </summary>
        public int Var1Type
        {
            get
            {
                return this.PrimitiveModule.ConfigurationBuffer[9] & 0x07;
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[9] &= 0xF8;
                this.PrimitiveModule.ConfigurationBuffer[9] |= (byte)(value & 0x07);
            }
        }

        /// <summary>
        /// Low three bits of byte 10, same scheme as Var1Type.
        /// </summary>
        public int Var2Type
        {
            get
            {
                return this.PrimitiveModule.ConfigurationBuffer[10] & 0x07;
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[10] &= 0xF8;
                this.PrimitiveModule.ConfigurationBuffer[10] |= (byte)(value & 0x07);
            }
        }

        /// <summary>
        /// An X coordinate takes a whole byte. The &amp;= 0x00 clears it and the OR stores value
        /// &amp; 0xFF, so 300 is stored as 44.
        /// </summary>
        public int DescriptionX
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[16] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[16] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[16] |= (byte)(value & 0xFF);
            }
        }
        public int DescriptionY
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[15] & 0xFF); //DESC_Y

            }
            set
            {
                // Mask 0x80 keeps bit 7 of byte 15 while the low seven bits are replaced.
                this.PrimitiveModule.ConfigurationBuffer[15] &= 0x80;
                // Stores 9 - value in seven bits: 1 becomes 8 and 0 becomes 9.
                this.PrimitiveModule.ConfigurationBuffer[15] |= (byte)((9 - value) & 0x7F);
            }
        }

        public int Var1X
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[20] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[20] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[20] |= (byte)(value & 0xFF);
            }
        }

        /// <summary>
        /// Unlike DescriptionY, this and the other Y fields use only the low nibble and keep the
        /// high nibble. Values 0 to 9 round-trip: 6 is stored as 3 and read as 9 - 3 = 6. Value 10
        /// would store (9 - 10) &amp; 0x0F = 15 and read back as -6.
        /// </summary>
        public int Var1Y
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[19] & 0xFF); //V1_Y

            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[19] &= 0xF0;
                this.PrimitiveModule.ConfigurationBuffer[19] |= (byte)((9 - value) & 0x0F); //metto l'inverso
            }
        }

        /// <summary>
        /// Byte 24, inside the V2 section 21 to 28.
        /// </summary>
        public int Var2X
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[24] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[24] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[24] |= (byte)(value & 0xFF);
            }
        }

        public int Var2Y
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[23] & 0xFF); //V2_Y

            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[23] &= 0xF0;
                this.PrimitiveModule.ConfigurationBuffer[23] |= (byte)((9 - value) & 0x0F); //metto l'inverso
            }
        }

        /// <summary>
        /// Byte 42, the last byte of the buffer and of the V3 section.
        /// </summary>
        public int Var3X
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[42] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[42] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[42] |= (byte)(value & 0xFF);
            }
        }

        /// <summary>
        /// Low nibble of byte 41, in the V3 tail.
        /// </summary>
        public int Var3Y
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[41] & 0xFF); //V3_Y

            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[41] &= 0xF0;
                this.PrimitiveModule.ConfigurationBuffer[41] |= (byte)((9 - value) & 0x0F); //metto l'inverso
            }
        }

        /// <summary>
        /// Byte 33, the last byte of the S1 section.
        /// </summary>
        public int VarState1X
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[33] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[33] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[33] |= (byte)(value & 0xFF);
            }
        }

        /// <summary>
        /// Low nibble of byte 32. The preset's 8 is stored as 1.
        /// </summary>
        public int VarState1Y
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[32] & 0xFF); //SBIT1_Y

            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[32] &= 0xF0;
                this.PrimitiveModule.ConfigurationBuffer[32] |= (byte)((9 - value) & 0x0F); //metto l'inverso
            }
        }

        public int VarState2X
        {
            get
            {
                return (this.PrimitiveModule.ConfigurationBuffer[38] & 0xFF);
            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[38] &= 0x00;
                this.PrimitiveModule.ConfigurationBuffer[38] |= (byte)(value & 0xFF);
            }
        }

        /// <summary>
        /// Low nibble of byte 37, in the S2 section.
        /// </summary>
        public int VarState2Y
        {
            get
            {
                return 9 - (this.PrimitiveModule.ConfigurationBuffer[37] & 0xFF); //SBIT2_Y

            }
            set
            {
                this.PrimitiveModule.ConfigurationBuffer[37] &= 0xF0;
                this.PrimitiveModule.ConfigurationBuffer[37] |= (byte)((9 - value) & 0x0F); //metto l'inverso
            }
        }

        /// <summary>
        /// Signed 16-bit value in bytes 25-26. The getter reads it with BitConverter.ToInt16 in the
        /// same byte order the setter wrote, so 1800 round-trips.
        /// </summary>
        public short V2Min
        {
            get
            {
                Int32 start = 25;
                return BitConverter.ToInt16(this.PrimitiveModule.ConfigurationBuffer, start);
            }
            set
            {
                byte[] b = BitConverter.GetBytes(value);
                Int32 start = 25;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = b[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = b[1];
            }

        }

        /// <summary>
        /// Bytes 27-28, using the same 16-bit scheme as V2Min and closing the V2 section.
        /// </summary>
        public short V2Max
        {
            get
            {
                Int32 start = 27;
                return BitConverter.ToInt16(this.PrimitiveModule.ConfigurationBuffer, start);
            }
            set
            {
                byte[] b = BitConverter.GetBytes(value);
                Int32 start = 27;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = b[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = b[1];
            }
        }

        #endregion

        #region Metodi di override per la generazione dei buffer


        /// <summary>
        /// Override that stores the setpoint address as 16 bits in bytes 13-14.
        /// </summary>
        public override int SetpointAddress
        {
            get
            {
                Int32 start = 13;
                // The two stored bytes are padded with two zero bytes before ToInt32, so the
                // result is never negative. On a little-endian host, 0x34, 0x12 reads as 4660 and
                // 0xFF, 0xFF as 65535.
                return BitConverter.ToInt32(new byte[] { this.PrimitiveModule.ConfigurationBuffer[start + 0], this.PrimitiveModule.ConfigurationBuffer[start + 1], 0, 0 }, 0);
            }
            set
            {
                byte[] b = BitConverter.GetBytes(value);
                Int32 start = 13;

                this.PrimitiveModule.ConfigurationBuffer[start + 0] = b[0];
                this.PrimitiveModule.ConfigurationBuffer[start + 1] = b[1];
            }
        }

        /// <summary>
        /// Returns a copy of the buffer cut after the last section in use. Sections are dropped
        /// only from the end, so a section is removed only when every section after it is unused
        /// too. UseV3 true keeps all 43 bytes even with S2 off.
        /// </summary>
        public override byte[] GetConfigurationBuffer()
        {
             //aggiusta il buffer di configurazione e lo restituisce
            int bufferSize = PrimitiveModule.ConfigurationBuffer.Length;
          
            // V3 occupies bytes 39 to 42, so without it the length drops from 43 to 39.
            if (this.UseV3 == false)
            {
                bufferSize -= 4;

                // S2 occupies bytes 34 to 38: 39 - 5 = 34.
                if (this.UseS2 == false)
                {
                    bufferSize -= 5;

                    // S1 occupies bytes 29 to 33: 34 - 5 = 29.
                    if (this.UseS1 == false)
                    {
                        bufferSize -= 5;

                        // V2 occupies bytes 21 to 28, so 29 - 8 = 21 keeps only the header and V1
                        // fields through byte 20. The library preset, with V3 and S2 off and S1
                        // on, yields 34 bytes.
                        if (this.UseV2 == false)
                            bufferSize -= 8;
                    }
                }
            }

            // A new array is returned, so changes made to it by callers do not reach
            // PrimitiveModule.ConfigurationBuffer.
            byte[] rBuffer = new byte[bufferSize];
            Array.Copy(this.PrimitiveModule.ConfigurationBuffer, rBuffer, bufferSize);

            return rBuffer;
        }


        /// <summary>
        /// Relies on GetPin finding all five pins named V1, V2, V3, S1 and S2, since each result is
        /// used directly.
        /// </summary>
        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Addresses are copied for every pin, including those of unused sections.
            // GetConfigurationBuffer later trims those bytes away if their sections are off.
            this.AddressV1 = GetPin("V1").AbsoluteAddress;
            this.AddressV2 = GetPin("V2").AbsoluteAddress;
            this.AddressV3 = GetPin("V3").AbsoluteAddress;
            this.AddressState1 = GetPin("S1").AbsoluteAddress;
            this.MaskState1 = GetPin("S1").Bit;
            this.AddressState2 = GetPin("S2").AbsoluteAddress;
            this.MaskState2 = GetPin("S2").Bit;

            // Collects the text table: six sections in fixed order (Title, V1, V2, S1, S2, V3),
            // each closed by 0xFF, then one extra 0xFF. ASCII encoding only yields bytes below
            // 0x80, so 0xFE and 0xFF never occur inside text and a skipped section is a lone 0xFF.
            List<Byte> values = new List<Byte>();

            #region Descrizioni
            //se titolo vuoto, niente
            if (this.Title == "") values.Add(0xFF);
            else
            {
                //aggiungo il titolo
                Byte[] tbytes = System.Text.Encoding.ASCII.GetBytes(this.Title);
                // The preset title ROOM 1 becomes its six ASCII bytes followed by 0xFF.
                values.AddRange(tbytes);
                values.Add(0xFF); //terminatore
            }

            //desc v1
            if (DescriptionV1 == "" || ShowIconV1 == true || UseV1 == false) values.Add(0xFF);
            else
            {
                // V1 text is written only when V1 is used, has text and shows no icon. Characters
                // outside ASCII are encoded as '?'.
                Byte[] tbytes1 = System.Text.Encoding.ASCII.GetBytes(DescriptionV1);
                values.AddRange(tbytes1);
                values.Add(0xFF); //terminatore
            }

            //desc v2
            if (DescriptionV2 == "" || ShowIconV2 == true || UseV2 == false) values.Add(0xFF);
            else
            {
                Byte[] tbytes2 = System.Text.Encoding.ASCII.GetBytes(DescriptionV2);
                values.AddRange(tbytes2);
                values.Add(0xFF); //terminatore
            }

            //desc s1
            if (ShowIconS1 == true || UseS1 == false) values.Add(0xFF);
            else
            {
                // Layout is the OFF text, then 0xFE, then the ON text, then 0xFF.
                string descS10 = DescriptionState1OFF;
                string descS11 = DescriptionState1ON;
                // Pads the shorter text with spaces so both have the same width. For example, OFF
                // and ON give 'OFF' and 'ON ', encoded 4F 46 46 FE 4F 4E 20 FF.
                Int32 descLen1 = Math.Max(descS10.Length, descS11.Length);
                if (descS11.Length < descLen1) descS11 = descS11.PadRight(descLen1, ' ');
                if (descS10.Length < descLen1) descS10 = descS10.PadRight(descLen1, ' ');

                // If both texts are empty, the section is just 0xFE 0xFF.
                if (descS10 != "") values.AddRange(System.Text.Encoding.ASCII.GetBytes(descS10));
                values.Add(0xFE);
                if (descS11 != "") values.AddRange(System.Text.Encoding.ASCII.GetBytes(descS11));
                values.Add(0xFF);
            }

            //desc s2
            if (ShowIconS2 == true || UseS2 == false) values.Add(0xFF);
            else
            {
                // The S2 pair uses the same OFF, 0xFE, ON, 0xFF layout and padding as S1.
                string descS20 = DescriptionState2OFF;
                string descS21 = DescriptionState2ON;
                Int32 descLen2 = Math.Max(descS20.Length, descS21.Length);
                if (descS21.Length < descLen2) descS21 = descS21.PadRight(descLen2, ' ');
                if (descS20.Length < descLen2) descS20 = descS20.PadRight(descLen2, ' ');

                if (descS20 != "") values.AddRange(System.Text.Encoding.ASCII.GetBytes(descS20));
                values.Add(0xFE);
                if (descS21 != "") values.AddRange(System.Text.Encoding.ASCII.GetBytes(descS21));
                values.Add(0xFF); 
            }

            //desc v3
            if (UseV3 == false) values.Add(0xFF); //se non usa V3
            else
            {

                // Cleared first so the bit reflects only the current label count, not an earlier
                // build.
                V3FoursStates = false;

                // 'OFF;ON;SBY' splits into three labels, and mixed separators such as 'A,B;C' also
                // work. An empty DescriptionV3 yields one empty element.
                string[] descS30 = DescriptionV3.Split(new char[]{';',','});
                // Five or more labels collapse the V3 section to a lone 0xFF, with V3FoursStates
                // left false.
                if(descS30.Length == 0 || descS30.Length > 4) values.Add(0xFF); //non va bene
                else
                {
                    if (descS30.Length == 4) V3FoursStates = true;

                    // The first pass finds the longest label and the second pads the rest with
                    // spaces to that length, so OFF, ON, SBY become 'OFF', 'ON ', 'SBY'.
                    int len=0;
                    for(int i=0; i<descS30.Length; i++)
                    {
                        if (descS30[i].Length > len) len = descS30[i].Length;
                    }
                    for(int i=0; i<descS30.Length; i++)
                    {
                        if (descS30[i].Length < len) descS30[i] = descS30[i].PadRight(len, ' ');
                    }

                    for(int i=0; i<descS30.Length; i++)
                    {
                        // A label can be empty here only when every label is empty, since padding
                        // otherwise fills it with spaces. It still gets its 0xFE, so the label
                        // count is kept.
                        if (descS30[i]==null || descS30[i]=="") values.Add(0xFE);
                        else
                        {
                            byte[] xbytes = System.Text.Encoding.ASCII.GetBytes(descS30[i]);
                            values.AddRange(xbytes);
                            values.Add(0xFE);
                        }
                    }
                    // Every label ends with 0xFE, and the last one is turned into 0xFF to close
                    // the section, giving 'OFF' FE 'ON ' FE 'SBY' FF for the preset. An empty
                    // DescriptionV3 therefore encodes as a single 0xFF.
                    values[values.Count-1] = 0xFF; //il segnalatore di fine lo imposta a 0xff
                }
            }
            // Closes the whole table. If every section is empty, the result is seven 0xFF bytes.
            values.Add(0xFF); //segnalatore di fine nel CFG
            #endregion

            // The table replaces the zero-length DefaultSetpointBuffer from the constructor, so
            // its size now follows the text lengths.
            this.PrimitiveModule.DefaultSetpointBuffer = values.ToArray();

             //ordine di esecuzione
            int execOrder = Screen1Block.ExecOrders++; //incrementa assieme al PLC
            // Post-increment means the first screen analyzed gets 0 and the eighth gets 7. A ninth
            // would get 8, which the ExecOrder setter stores as 0 after masking.
            this.ExecOrder = execOrder;
            // Checks the counter value before the 3-bit mask of byte 11 is applied.
            if (execOrder > 7)
                App.AddError(
                    new Error(App.Resources.GetString("REBUILD_ERROR_TOOMANYSCREENS"),
                    string.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"),
                        Compiler.CurrentCompilingPLC.Name, Compiler.CurrentCompilingPLC.Code)));
        }



        #endregion

       
    }
}
