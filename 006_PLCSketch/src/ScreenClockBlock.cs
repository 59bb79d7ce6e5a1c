/*
 * Clock screen that reuses Screen1Block's configuration layout and adds two flags in byte 12. It
 * fills the default setpoint buffer with a title line and a row of weekday labels, then claims an
 * execution slot from the shared ScreenX.ExecOrders counter. CreateForLibrary presets a
 * two-variable clock layout titled "Data e Ora".
 */
using System;
using System.Collections.Generic;
using System.Drawing.Text;
using System.Linq;
using System.Text;

namespace PLCSketch
{
    [LorleLor.Serialization.FileVersion("CFG_V01")]
    public class ScreenClockBlock : Screen1Block
    {
        public bool Var1SecondVariables
        {
            // Bit 0x40 of byte 12; Var2SecondVariables uses bit 0x80 of the same byte.
            get { return ((PrimitiveModule.ConfigurationBuffer[12] & 0x40) == 0x40); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[12] |= 0x40;
                else
                    PrimitiveModule.ConfigurationBuffer[12] &= 0xBF;
            }
        }

        public bool Var2SecondVariables
        {
            get { return ((PrimitiveModule.ConfigurationBuffer[12] & 0x80) == 0x80); }
            set
            {
                if (value)
                    PrimitiveModule.ConfigurationBuffer[12] |= 0x80;
                else
                    PrimitiveModule.ConfigurationBuffer[12] &= 0x7F;
            }
        }


        public override void AnalyzePinAndFillCfgBuffer()
        {
            // Replaces the base implementation without calling it. The buffer is the title's ASCII
            // bytes plus 0xFF (just 0xFF when the title is empty), five more 0xFF bytes, then
            // seven three-letter day labels separated by 0xFE and ended by 0xFF. A ten-character
            // title gives 10 + 1 + 5 + 21 + 6 + 1 = 44 bytes.
            List<byte> bytelist = new List<byte>();
            if (Title == "")
            {
                bytelist.Add(0xFF);
            }
            else
            {
                // ASCII encoding turns characters outside ASCII into '?'.
                Byte[] usernameb = ASCIIEncoding.ASCII.GetBytes(Title);
                bytelist.AddRange(usernameb);
                bytelist.Add(0xFF);
            }
            // Runs for n = 35 to 39, five times; n itself is not used.
            for (int n = 35; n <= 39; n++)
            {
                bytelist.Add(0xFF);
            }
            //RIGA 2
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("LUN"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("MAR"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("MER"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("GIO"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("VEN"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("SAB"));
            bytelist.Add(0xFE);
            bytelist.AddRange(ASCIIEncoding.ASCII.GetBytes("DOM"));
            bytelist.Add(0xFF);
            // Overwrites the setpoint buffer on each call, so its length follows the current
            // title.
            PrimitiveModule.DefaultSetpointBuffer = bytelist.ToArray();
            // Same slot claim as Screen2Block: the static counter is read, advanced and stored in
            // ExecOrder.
            byte myorder = ScreenX.ExecOrders;
            ScreenX.ExecOrders++;
            ExecOrder = myorder;
            // Reports too many screens once the slot number passes 7, the most that the 3 bits of
            // ExecOrder hold; the error is only recorded and compilation of this block continues.
            if (myorder > 7)
            {
                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_TOOMANYSCREENS"), String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPLC"), Compiler.CurrentCompilingPLC.Name, Compiler.CurrentCompilingPLC.Code)));
            }
        }

        public static ScreenClockBlock CreateForLibrary()
        {
            ScreenClockBlock block = new ScreenClockBlock();
            block.Pins = new System.Collections.ArrayList();
            block.Pins.Clear();
            block.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Screen;
            block.UseV1 = true; block.UseV2 = true;
            block.UseV3 = block.UseS1 = block.UseS2 = false;
            // Variables 1 and 2 are on at addresses 1480 and 1483, both marked as second
            // variables, with types 0 and 1, placed at Y 5 and 8, and variable 1 shown large. The
            // third variable and both states are off.
            block.AddressV1 = 1480; block.AddressV2 = 1483;
            block.Var1SecondVariables = true; block.Var2SecondVariables = true;
            block.Var1Type = 0; block.Var2Type = 1;
            block.DescriptionX = 1; block.DescriptionY = 1;
            block.Title = "Data e Ora";
            block.Var1X = 1; block.Var1Y = 5;
            block.Var2X = 1; block.Var2Y = 8;
            block.VarState1X = 1; block.VarState1Y = 1;
            block.VarState2X = 1; block.VarState2Y = 1;
            block.Var3X = 1; block.Var3Y = 1;
            block.DescriptionV1 = ""; block.DescriptionV2 = "";
            block.DescriptionState1OFF = ""; block.DescriptionState2OFF = "";
            block.DescriptionState1ON = ""; block.DescriptionState2ON = "";
            block.DescriptionV3 = "";
            block.ShowIconS1 = false;
            block.ShowIconV1 = false; block.ShowIconV2 = false;
            block.Var1Large = true; block.Var2Large = false;
            block.Name = "MenuClock?";
            block.ImageResource = "IMG_SCREEN1CLOCK";
            block.Identifier = 125;
            return block;
        }
    }
}
