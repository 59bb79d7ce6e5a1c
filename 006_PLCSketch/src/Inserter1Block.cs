/*
 * Defines two PLC blocks that share one configuration layout. Inserter1Block sets CONFIG_BUFFER to
 * 119, allocates a configuration buffer of that size, sets ISC to 18 and sets a run time of 300 in
 * its constructor. Pumps1Block inherits all of that unchanged. Each class has a static
 * CreateForLibrary that builds a template instance, replaces its pin list, and sets shape, name,
 * image resource and inherited configuration properties. Pumps1Block also overrides
 * GenerateNodeforDisplay, which turns the block into a panel group node of four variable nodes.
 * Each of those nodes pairs two pins that its own CreateForLibrary adds, so the pin names in both
 * places must stay in step.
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
    /// Classe per la gestione del modulo Inserter1.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Inserter1Block : InserterBlock
    {
        /// Costruttore.
        public Inserter1Block()
            : base()
        {
            // CONFIG_BUFFER must be set before the next line because it sizes the array: 119
            // bytes, indices 0 to 118.
            this.CONFIG_BUFFER = 119;
            // A newly allocated array starts with every byte at zero, so any configuration value
            // reads as zero until a property assigns it.
            this.PrimitiveModule.ConfigurationBuffer = new byte[this.CONFIG_BUFFER];
            this.PrimitiveModule.ISC = 18;
            this.TimeToRun = 300;
        }
        /// Metodo statico.
        public static Inserter1Block CreateForLibrary()
        {
            // The constructor runs first, so the buffer and ISC are already in place before any
            // property below is assigned.
            Inserter1Block tmp = new Inserter1Block();
            // A fresh list replaces whatever pin list the constructor produced, so the template
            // has exactly the 27 pins added below.
            tmp.Pins = new ArrayList();
            tmp.Pins.Clear();
            // Each pin takes a name, a type, a flag and two numbers. Here the X and T inputs have
            // the flag false and second number 0, and the C pins are Internal with first number 0.
            // The Y and ALL pins have the flag true and second number 6.
            tmp.Pins.Add(new Pin("X1", Pin.Types.Input, false, 1, 0));       
            tmp.Pins.Add(new Pin("X2", Pin.Types.Input, false, 2, 0));       
            tmp.Pins.Add(new Pin("X3", Pin.Types.Input, false, 3, 0));       
            tmp.Pins.Add(new Pin("X4", Pin.Types.Input, false, 4, 0));       
            tmp.Pins.Add(new Pin("X5", Pin.Types.Input, false, 5, 0));       
            tmp.Pins.Add(new Pin("T1", Pin.Types.Input, false, 6, 0));       
            tmp.Pins.Add(new Pin("T2", Pin.Types.Input, false, 7, 0));       
            tmp.Pins.Add(new Pin("T3", Pin.Types.Input, false, 8, 0));       
            tmp.Pins.Add(new Pin("T4", Pin.Types.Input, false, 9, 0));       
            tmp.Pins.Add(new Pin("T5", Pin.Types.Input, false, 10, 0));      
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
            // E and TO complete the set: E is an Input and TO is Internal, both with the flag
            // false.
            tmp.Pins.Add(new Pin("E", Pin.Types.Input, false, 10, 2));       
            tmp.Pins.Add(new Pin("TO", Pin.Types.Internal, false, 10, 4));

            // This template uses the Large shape, against Small in Pumps1Block with its 10 pins.
            tmp.BlockShape = RalroVio.Controls.Drawable.BlockShapes.Large;
            tmp.Name = "Inserter?";
            tmp.ImageResource = "IMG_INSERTER1";
            // Identifier 122 is also used by Pumps1Block and by both Inserter2 templates, so it
            // does not tell these block kinds apart. ImageResource and ISC do differ between them.
            tmp.Identifier = 122;
            // Inputs 3 and Outputs 4 are assigned directly; nothing here derives them from the
            // number of pins above.
            tmp.Inputs = 3;
            tmp.Outputs = 4;
            tmp.ExternalCounter = false;
            tmp.SPexternal = false;
            tmp.InternalSP = 10;
            tmp.DelayBetweenActivations = true;
            tmp.CountEvents = false;
            tmp.OnlySetAlarms = true;

            return tmp;
        }
    }

    /// <summary>
    /// Pumps1Block adds no constructor logic, so it inherits the 119-byte buffer, ISC 18 and run
    /// time 300 from Inserter1Block. Only its template and its panel layout differ.
    /// </summary>
    [FileVersion("CFG_V01")]
    public class Pumps1Block : Inserter1Block
    {
        public Pumps1Block() 
            : base()
        {
        }

        public static Pumps1Block CreateForLibrary()
        {
            Pumps1Block tmp = new Pumps1Block();
            // This list has 10 pins: T1, T2, E, TO, C1, C2, Y1, Y2, ALL1 and ALL2.
            // GenerateNodeforDisplay fetches every one of them except E and TO.
            tmp.Pins = new ArrayList();
            tmp.Pins.Clear();
            // The numbers differ from the Inserter1 template: T1 is 0,0 here against 6,0 there,
            // and the C pins take first number 3 instead of 0.
            tmp.Pins.Add(new Pin("T1", Pin.Types.Input, false, 0, 0));
            tmp.Pins.Add(new Pin("T2", Pin.Types.Input, false, 1, 0));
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
            tmp.ImageResource = "IMG_PUMPS1";
            tmp.Identifier = 122;
            // Inputs 1 and Outputs 2 replace the 3 and 4 of the Inserter1 template; the settings
            // that follow repeat that template.
            tmp.Inputs = 1;
            tmp.Outputs = 2;
            tmp.ExternalCounter = false;
            tmp.SPexternal = false;
            tmp.InternalSP = 10;
            tmp.DelayBetweenActivations = true;
            tmp.CountEvents = false;
            tmp.OnlySetAlarms = true;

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
                // A non-empty Remark becomes the group's display text; otherwise the block Name is
                // used.
                grp_node.SetDisplayString(Remark, false);
            }
            else
            {
                grp_node.String = this.Name;
            }
            // The group ID is built from three parts: the PLC's UniqueID, this block's UniqueID
            // and sub code 0. The child nodes below reuse the first two parts with sub codes 1 to
            // 4.
            BaseNode.Panel_SetPLCCode(ref grp_node.ID, plc.UniqueID);	//Codice PLC in cui è il blocco.
            BaseNode.Panel_SetBlockCode(ref grp_node.ID, this.UniqueID);	//Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref grp_node.ID, 0);	//SubID del blocco.
            grp_node.Category = BaseNode.Categories.PUMPS;				//Tipo di categoria in cui indirizza il blocco.
            
            // These locals are reused by all four sections. Each section creates new node and
            // variable objects and reassigns letter before use, so no values carry over from the
            // previous section.
            VariablesNode tmp_var;
            PanelVariable var_zero, var_one;
            Pin p1, p2;
            string letter;

            /**********************************************************/
            //STATO.
            tmp_var = new VariablesNode();
            var_zero = new PanelVariable();
            var_one = new PanelVariable();
            // Each variables node holds two panel variables in fixed order: var_zero is bound to
            // the first pin of the pair and var_one to the second.
            tmp_var.Variables.Add(var_zero);
            tmp_var.Variables.Add(var_one);
            BaseNode.Panel_SetPLCCode(ref tmp_var.ID, plc.UniqueID);         //Codice del PLC.
            BaseNode.Panel_SetBlockCode(ref tmp_var.ID, this.UniqueID);         //Codice del Blocco.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 1);    //SubID del blocco.
            letter = "Y";
            tmp_var.Name = letter;
            tmp_var.String = "Stato";
            tmp_var.Export = true;
            // Each chained assignment gives both variables the same value; the state pair gets
            // View access only.
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.View;
            var_one.Code = var_zero.Code = plc.Code;
            var_one.OneText = var_zero.OneText = "ON";
            var_one.ZeroText = var_zero.ZeroText = "OFF";
            var_one.RightAlign = var_zero.RightAlign = true;
            p1 = this.GetPin("Y1");
            p2 = this.GetPin("Y2");
            // The first fill call binds the first variable to Y1 and the second binds the other
            // variable to Y2, with both pins passed by ref.
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            // StartData is assigned after the fill calls, so 14 and 21 are the values left on the
            // variables whatever the helper set.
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
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 2);    //SubID del blocco.
            letter = "A";
            tmp_var.Name = letter;
            tmp_var.String = "Allarmi";
            tmp_var.Export = true;
            // Alarm variables get Modify access, and ModifyByReset is set below, whereas the state
            // pair was View only.
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.Modify;
            var_one.Code = var_zero.Code = plc.Code;
            p1 = this.GetPin("ALL1");
            p2 = this.GetPin("ALL2");
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            // Here the texts are set after the fill calls, the reverse of the state section, so
            // these values override anything the helper sets.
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
            // This node gets sub code 4 although it is added third, and the thermal node that
            // follows gets 3. Sub codes therefore do not match position in the group.
            BaseNode.Panel_SetSubCode(ref tmp_var.ID, 4);    //SubID del blocco.
            letter = "T";
            // The name T is shared with the thermal node below; the two nodes are told apart by
            // sub code 4 against 3.
            tmp_var.Name = letter;
            tmp_var.String = "TL";
            tmp_var.Export = true;
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.Modify;
            var_one.ModifyByReset = var_zero.ModifyByReset = true;
            var_one.Code = var_zero.Code = plc.Code;
            p1 = this.GetPin("C1");
            p2 = this.GetPin("C2");
            // C1 and C2 are Internal pins and go through FillAnalogNode instead of the digital
            // fill used by the other three sections.
            this.FillAnalogNode(ref var_zero, ref p1);
            this.FillAnalogNode(ref var_one, ref p2);
            // The range 0 to 10,000,000, formula Me, unit m and zero digits are all set after the
            // fill calls, so they take effect over anything the helper set.
            var_one.MinValue = var_zero.MinValue = 0;
            var_one.MaxValue = var_zero.MaxValue = 10000000;
            var_one.Formula = var_zero.Formula = "Me";
            var_one.EU = var_zero.EU = "m";
            var_one.RightAlign = var_zero.RightAlign = true;
            var_one.Digits = var_zero.Digits = 0;
            // The analog pair uses StartData 4 and 15, unlike the 14 and 21 of the digital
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
            letter = "T";
            tmp_var.Name = letter;
            tmp_var.String = "Termici";
            tmp_var.Export = true;
            var_one.AccessRights = var_zero.AccessRights = HMI.AccessRights.View;
            var_one.Code = var_zero.Code = plc.Code;
            var_one.OneText = var_zero.OneText = "ON";
            var_one.ZeroText = var_zero.ZeroText = "OFF";
            var_one.RightAlign = var_zero.RightAlign = true;
            // T1 and T2 feed the two thermal variables, matching the two T pins in this class's
            // template.
            p1 = this.GetPin("T1");
            p2 = this.GetPin("T2");
            this.FillDigitalNode(ref var_zero, ref p1);
            this.FillDigitalNode(ref var_one, ref p2);
            var_zero.StartData = 14;
            var_one.StartData = 21;
            grp_node.AddNode(tmp_var);

            return grp_node;
        }
    }
}
