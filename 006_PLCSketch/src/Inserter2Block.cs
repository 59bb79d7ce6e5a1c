/*
 * Defines Inserter2Block and Pumps2Block, which follow the Inserter1 pattern but set ISC to 19 and
 * use F pins in place of T pins. Inserter2Block adds two wait times, TOWaitOFF and TOWaitON, which
 * have no fields of their own. Each reads and writes three bytes of
 * PrimitiveModule.ConfigurationBuffer: indices 113 to 115 and 116 to 118, the last six bytes of
 * the 119-byte buffer the constructor allocates. CreateForLibrary therefore relies on the
 * constructor having run before it assigns them. Pumps2Block inherits the buffer and wait times,
 * builds a 10-pin template and overrides GenerateNodeforDisplay to group its pins into four panel
 * variable nodes.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using RalroVio;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Resources;

namespace PLCSketch
{
    /// <summary>
    /// Classe per la gestione del modulo Inserter2.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Inserter2Block : InserterBlock
    {
        /// Costruttore.
        public Inserter2Block() 
            : base()
        {
            // The buffer must be at least 119 bytes because TOWaitON touches index 118. A smaller
            // CONFIG_BUFFER makes both wait-time accessors throw IndexOutOfRangeException.
            this.CONFIG_BUFFER = 119;
            this.PrimitiveModule.ConfigurationBuffer = new byte[this.CONFIG_BUFFER];
            // ISC 19 is the only constructor value that differs from Inserter1Block.
            this.PrimitiveModule.ISC = 19;
            this.TimeToRun = 300;
        }
        /// Metodo statico.
        public static Inserter2Block CreateForLibrary()
        {
            Inserter2Block tmp = new Inserter2Block();
            // The 27-pin list mirrors Inserter1Block, except that F1 to F5 take the places and
            // numbers of T1 to T5.
            tmp.Pins = new ArrayList();
            tmp.Pins.Clear();
            tmp.Pins.Add(new Pin("X1", Pin.Types.Input, false, 1, 0));       
            tmp.Pins.Add(new Pin("X2", Pin.Types.Input, false, 2, 0));       
            tmp.Pins.Add(new Pin("X3", Pin.Types.Input, false, 3, 0));       
            tmp.Pins.Add(new Pin("X4", Pin.Types.Input, false, 4, 0));       
            tmp.Pins.Add(new Pin("X5", Pin.Types.Input, false, 5, 0));       
            tmp.Pins.Add(new Pin("F1", Pin.Types.Input, false, 6, 0));       
            tmp.Pins.Add(new Pin("F2", Pin.Types.Input, false, 7, 0));       
            tmp.Pins.Add(new Pin("F3", Pin.Types.Input, false, 8, 0));       
            tmp.Pins.Add(new Pin("F4", Pin.Types.Input, false, 9, 0));       
            tmp.Pins.Add(new Pin("F5", Pin.Types.Input, false, 10, 0));      
            tmp.Pins.Add(new Pin("C1", Pin.Types.Internal, false, 0, 1));   
            tmp.Pins.Add(new Pin("C2", Pin.Types.Internal, false, 0, 2));   
            tmp.Pins.Add(new Pin("C3", Pin.Types.Internal, false, 0, 3));   
            tmp.Pins.Add(new Pin("C4", Pin.Types.Internal, false, 0, 4));   
            tmp.Pins.Add(new Pin("C5", Pin.Types.Internal, false, 0, 5));  
            tmp.Pins.Add(new Pin("Y1", Pin.Types.Input, true, 1, 6));       
            tmp.Pins.Add(new Pin("Y2", Pin.Types.Input, true, 2, 6));       
            tmp.Pins.Add(new Pin("Y3", Pin.Types.Input, true, 3, 6));       
            tmp.Pins.Add(new Pin("Y4", Pin.Types.Input, true, 4, 6)); 
            tmp.Pins.Add(new Pin("Y5", Pin.Types.Input, true, 5, 6)); 
            tmp.Pins.Add(new Pin("ALL1", Pin.Types.Input, true, 6, 6)); 
            tmp.Pins.Add(new Pin("ALL2", Pin.Types.Input, true, 7, 6)); 
            tmp.Pins.Add(new Pin("ALL3", Pin.Types.Input, true, 8, 6)); 
            tmp.Pins.Add(new Pin("ALL4", Pin.Types.Input, true, 9, 6)); 
            tmp.Pins.Add(new Pin("ALL5", Pin.Types.Input, true, 10, 6)); 
            tmp.Pins.Add(new Pin("E", Pin.Types.Input, false, 10, 2)); 
            tmp.Pins.Add(new Pin("TO", Pin.Types.Internal, false, 10, 4));

            tmp.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Large;
            tmp.Name = "Inserter?";
            tmp.ImageResource = "IMG_INSERTER2";
            tmp.Identifier = 122;
            tmp.ExternalCounter = false;
            tmp.SPexternal = false;
            tmp.InternalSP = 10;
            tmp.DelayBetweenActivations = true;
            tmp.CountEvents = false;
            tmp.OnlySetAlarms = true;
            // Both wait times go straight into the configuration buffer. With 15, each three-byte
            // slot holds 0x0F, 0x00, 0x00 on a little-endian machine.
            tmp.TOWaitON = 15;
            tmp.TOWaitOFF = 15;
            // Inputs 3 and Outputs 4 match the Inserter1 template.
            tmp.Inputs = 3;
            tmp.Outputs = 4;

            return tmp;
        }

        /// <summary>
        /// Tempo di attesa OFF Inserter2.
        /// </summary>
        public int TOWaitOFF
        {
            // The getter rebuilds an int from the three stored bytes plus a zero fourth byte. On a
            // little-endian machine the result is therefore always between 0 and 16,777,215.
            // BitConverter uses the machine's byte order here as in the setter, so a value within
            // that range round-trips on one machine.
            get
            {
                byte[] buffer = new byte[4];
                int sIndex = 113;
                buffer[0] = PrimitiveModule.ConfigurationBuffer[sIndex +0];
                buffer[1] = PrimitiveModule.ConfigurationBuffer[sIndex +1];
                buffer[2] = PrimitiveModule.ConfigurationBuffer[sIndex +2];
                buffer[3] = 0;
                return BitConverter.ToInt32(buffer, 0);
            }
            // Only the first three of the four bytes from GetBytes are stored, which on a
            // little-endian machine are the low three. Example: 15 is stored as 0F 00 00 and read
            // back as 15. 16,777,216 is stored as 00 00 00 and read back as 0, and -1 is stored as
            // FF FF FF and read back as 16,777,215.
            set
            {
                int sIndex = 113;
                byte[] a;

                a = BitConverter.GetBytes(value);

                PrimitiveModule.ConfigurationBuffer[sIndex +0] = a[0];
                PrimitiveModule.ConfigurationBuffer[sIndex +1] = a[1];
                PrimitiveModule.ConfigurationBuffer[sIndex +2] = a[2];
            }
        }

        /// <summary>
        /// Tempo di attesa ON Inserter2.
        /// </summary>
        public int TOWaitON
        {
            // This getter uses the same three-byte layout as TOWaitOFF, but at indices 116 to 118,
            // which ends on the buffer's last byte.
            get
            {
                byte[] buffer = new byte[4];
                int sIndex = 116;
                buffer[0] = PrimitiveModule.ConfigurationBuffer[sIndex +0];
                buffer[1] = PrimitiveModule.ConfigurationBuffer[sIndex +1];
                buffer[2] = PrimitiveModule.ConfigurationBuffer[sIndex +2];
                buffer[3] = 0;
                return BitConverter.ToInt32(buffer, 0);
            }
            set
            {
                int sIndex = 116;
                byte[] a;

                a = BitConverter.GetBytes(value);

                // The fourth byte of the value is dropped, so the write never reaches past index
                // 118.
                PrimitiveModule.ConfigurationBuffer[sIndex +0] = a[0];
                PrimitiveModule.ConfigurationBuffer[sIndex +1] = a[1];
                PrimitiveModule.ConfigurationBuffer[sIndex +2] = a[2];
            }
        }
    }

    /// <summary>
    /// Pumps2Block inherits ISC 19, the 119-byte buffer and both wait-time accessors; its own
    /// constructor adds nothing.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Pumps2Block : Inserter2Block
    {
        public Pumps2Block()
            : base()
        {
        }

        public static Pumps2Block CreateForLibrary()
        {
            Pumps2Block tmp = new Pumps2Block();
            // This list has 10 pins: F1, F2, E, TO, C1, C2, Y1, Y2, ALL1 and ALL2, with the same
            // numbers that Pumps1Block gives to T1, T2 and the rest. GenerateNodeforDisplay
            // fetches all of them except E and TO.
            tmp.Pins = new ArrayList();
            tmp.Pins.Clear();
            tmp.Pins.Add(new Pin("F1", Pin.Types.Input, false, 0, 0));
            tmp.Pins.Add(new Pin("F2", Pin.Types.Input, false, 1, 0));
            tmp.Pins.Add(new Pin("E", Pin.Types.Input, false, 3, 0));
            tmp.Pins.Add(new Pin("TO", Pin.Types.Internal, false, 3, 4));
            tmp.Pins.Add(new Pin("C1", Pin.Types.Internal, false, 3, 2));
            tmp.Pins.Add(new Pin("C2", Pin.Types.Internal, false, 3, 3));
            tmp.Pins.Add(new Pin("Y1", Pin.Types.Input, true, 0, 6));
            tmp.Pins.Add(new Pin("Y2", Pin.Types.Input, true, 1, 6));
            tmp.Pins.Add(new Pin("ALL1", Pin.Types.Input, true, 2, 6));
            tmp.Pins.Add(new Pin("ALL2", Pin.Types.Input, true, 3, 6));

            tmp.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Small;
            tmp.Name = "Pumps?";
            tmp.ImageResource = "IMG_PUMPS2";
            tmp.Identifier = 122;
            tmp.Inputs = 1;
            tmp.Outputs = 2;
            tmp.ExternalCounter = false;
            tmp.SPexternal = false;
            tmp.InternalSP = 10;
            tmp.DelayBetweenActivations = true;
            tmp.CountEvents = false;
            tmp.OnlySetAlarms = true;
            // The wait times are written into the buffer allocated by the inherited constructor.
            // Without these two lines those six bytes would stay zero, as a new array starts
            // zeroed.
            tmp.TOWaitON = 15;
            tmp.TOWaitOFF = 15;
            
            return tmp;
        }

        /// <summary>
        /// Nodo da visualizzare sul pannello.
        /// </summary>
        /// <param name="plc">PLC.</param>
        /// <returns>Gruppo di nodi.</returns>
        public override GroupNode GenerateNodeforDisplay(PLC plc)
        {
            //Crea un gruppo di nodi.
            GroupNode grp_node = new GroupNode();

            //Attibuisce il nome/descrizione al gruppo.
            if (this.Remark != "")
            {
                // A non-empty Remark is shown as the group's display text; otherwise the block
                // Name is used.
                grp_node.SetDisplayString(Remark, false);
            }
            else
            {
                grp_node.String = this.Name;
            }
            // The group ID takes the PLC UniqueID, the block UniqueID and sub code 0. Each child
            // node below keeps the first two parts and takes its own sub code.
            BaseNode.Panel_SetPLCCode(ref grp_node.ID, plc.UniqueID);	//Codice PLC in cui è il blocco.
            BaseNode.Panel_SetBlockCode(ref grp_node.ID, this.UniqueID);	//Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref grp_node.ID, 0);	//SubID del blocco.
            // Category PUMPS is the same as in Pumps1Block, so both pump templates are placed in
            // one panel category.
            grp_node.Category = BaseNode.Categories.PUMPS;				//Tipo di categoria in cui indirizza il blocco.
            
            VariablesNode tmp_var;
            PanelVariable var_zero, var_one;
            Pin p1, p2;
            string letter;
            
            /**********************************************************/
            //STATO.
            tmp_var = new VariablesNode();
            var_zero = new PanelVariable();
            var_one = new PanelVariable();
            // var_zero is added first and bound to the first pin of each pair, and var_one second.
            tmp_var.Variables.Add(var_zero);
            tmp_var.Variables.Add(var_one);
            BaseNode.Panel_SetPLCCode(ref tmp_var.ID, plc.UniqueID);         //Codice del PLC.
            BaseNode.Panel_SetBlockCode(ref tmp_var.ID, this.UniqueID);         //Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 1);    //SubID del blocco.
            letter = "Y";
            tmp_var.Name = letter;
            tmp_var.String = "Stato";
            tmp_var.Export = true;
            // The state pair is View only, while the alarm and work-time pairs below get Modify
            // access.
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.View;
            var_one.Code = var_zero.Code = plc.Code;
            var_one.OneText = var_zero.OneText = "ON";
            var_one.ZeroText = var_zero.ZeroText = "OFF";
            var_one.RightAlign = var_zero.RightAlign = true;
            p1 = this.GetPin("Y1");
            p2 = this.GetPin("Y2");
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            // StartData 14 and 21 are set after the fill calls, so they are the final values
            // whatever the helper assigned.
            var_zero.StartData = 14;
            var_one.StartData = 21;
            grp_node.AddNode(tmp_var);

            /**********************************************************/
            //ALLARMI.
            tmp_var = new VariablesNode();
            var_zero = new PanelVariable();
            var_one = new PanelVariable();
            tmp_var.Variables.Add(var_zero);
            tmp_var.Variables.Add(var_one);
            BaseNode.Panel_SetPLCCode(ref tmp_var.ID, plc.UniqueID);         //Codice del PLC.
            BaseNode.Panel_SetBlockCode(ref tmp_var.ID, this.UniqueID);         //Codice del Blocco.
            // Sub codes run 1, 2, 4, 3 for state, alarms, work time and the F-pin section, so a
            // child's sub code does not equal its position in the group.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 2);    //SubID del blocco.
            letter = "A";
            tmp_var.Name = letter;
            tmp_var.String = "Allarmi";
            tmp_var.Export = true;
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.Modify;
            var_one.Code = var_zero.Code = plc.Code;
            p1 = this.GetPin("ALL1");
            p2 = this.GetPin("ALL2");
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            // The alarm texts ALL and __ are set after the fill calls, so they override anything
            // the helper set.
            var_one.OneText = var_zero.OneText = "ALL";
            var_one.ZeroText = var_zero.ZeroText = "__";
            var_one.RightAlign = var_zero.RightAlign = true;
            var_one.ModifyByReset = var_zero.ModifyByReset = true;
            var_zero.StartData = 14;
            var_one.StartData = 21;
            grp_node.AddNode(tmp_var);

            /**********************************************************/
            //TEMPO DI LAVORO.
            tmp_var = new VariablesNode();
            var_zero = new PanelVariable();
            var_one = new PanelVariable();
            tmp_var.Variables.Add(var_zero);
            tmp_var.Variables.Add(var_one);
            BaseNode.Panel_SetPLCCode(ref tmp_var.ID, plc.UniqueID);         //Codice del PLC.
            BaseNode.Panel_SetBlockCode(ref tmp_var.ID, this.UniqueID);         //Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 4);    //SubID del blocco.
            letter = "T";
            tmp_var.Name = letter;
            tmp_var.String = "TL";
            tmp_var.Export = true;
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.Modify;
            var_one.ModifyByReset = var_zero.ModifyByReset = true;
            var_one.Code = var_zero.Code = plc.Code;
            // The work-time section reads internal pins C1 and C2 as analog values. Its bounds,
            // formula, unit and digits are set after the fill calls so that they take effect.
            p1 = this.GetPin("C1");
            p2 = this.GetPin("C2");
            this.FillAnalogNode(ref var_zero, ref p1);
            this.FillAnalogNode(ref var_one, ref p2);
            var_one.MinValue = var_zero.MinValue = 0;
            var_one.MaxValue = var_zero.MaxValue = 10000000;
            var_one.Formula = var_zero.Formula = "Me";
            var_one.EU = var_zero.EU = "m";
            var_one.RightAlign = var_zero.RightAlign = true;
            var_one.Digits = var_zero.Digits = 0;
            // The analog StartData values 4 and 15 differ from the 14 and 21 used by the digital
            // sections.
            var_zero.StartData = 4;
            var_one.StartData = 15;
            grp_node.AddNode(tmp_var);

            /**********************************************************/
            //TERMICI.
            tmp_var = new VariablesNode();
            var_zero = new PanelVariable();
            var_one = new PanelVariable();
            tmp_var.Variables.Add(var_zero);
            tmp_var.Variables.Add(var_one);
            BaseNode.Panel_SetPLCCode(ref tmp_var.ID, plc.UniqueID);         //Codice del PLC.
            BaseNode.Panel_SetBlockCode(ref tmp_var.ID, this.UniqueID);         //Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 3);    //SubID del blocco.
            // The letter T is reused from the work-time node; sub code 3 against 4 keeps the two
            // nodes apart.
            letter = "T";
            tmp_var.Name = letter;
            // This section shows F1 and F2 under the label FB, where Pumps1Block shows T1 and T2
            // under Termici.
            tmp_var.String = "FB";
            tmp_var.Export = true;
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.View;
            var_one.Code = var_zero.Code = plc.Code;
            var_one.OneText = var_zero.OneText = "ON";
            var_one.ZeroText = var_zero.ZeroText = "OFF";
            var_one.RightAlign = var_zero.RightAlign = true;
            p1 = this.GetPin("F1");
            p2 = this.GetPin("F2");
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            var_zero.StartData = 14;
            var_one.StartData = 21;
            grp_node.AddNode(tmp_var);

            // The returned group holds four nodes, in the order state, alarms, work time, then the
            // F-pin section.
            return grp_node;
        }
    }
}
