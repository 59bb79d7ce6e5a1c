/*
 * Describes a board with eight digital inputs. The parameterless constructor sets only the board
 * identifier and image on top of the base defaults. The PLC-bound constructor names the board,
 * adds eight digital inputs and sets its own filter values. It then copies those values into the
 * configuration buffer.
 */
using System.Xml.Serialization;

using System.Reflection.Emit;
using PLCSketch.UI;
using LorleLor.Serialization;
using DataLoggers;
using System.Drawing;
using LorleLor.Protocols;

using System.ServiceModel;

namespace PLCSketch
{
    [FileVersion("CFG_V01")]
    public class MLSmartBoardDI8 : SmartBoard
    {
        /// <summary>
        /// The base parameterless constructor has already run, so the 128-byte I/O buffers and the
        /// slave flag are in place before these two values are set.
        /// </summary>
        public MLSmartBoardDI8()
        {
            BoardID = 4;
            Image = "IMG_PLC_IN8_C";
        }
        public MLSmartBoardDI8(PLC plc, bool slaveboard) : base(plc, slaveboard)
        {
            Name = "ML-DI8";
            Remark = "8 Ingressi Digitali ";
            Remote = false;
            Internal = false;
            SlotMask = 0;
            ReadMessage = true;
            WriteMessage = true;
            BusCurrentmA = 80;
            BoardID = 4;
            Image = "IMG_PLC_IN8_C";
            

            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();
            AddDI();

            // These run after the base constructor, so they replace any filter values it copied
            // from a DDCCompact PLC. FillBuffersSpecialized must come last so that
            // ConfigDeviceBuffer bytes 2 to 5 receive these values.
            FsI2C_Filter = 0x00;
            AllFsGeneralFilter = 16;
            AllFsDataBufOK_Filter = 0x43;
            FillBuffersSpecialized();
        }
    }
}
