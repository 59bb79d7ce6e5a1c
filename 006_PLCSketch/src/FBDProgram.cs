using System;
using System.Collections;
using System.Text;
using System.IO;
using System.Drawing;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Windows.Forms;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class FBDProgram : Program
	{
	    #region Data
        /// <summary>
        /// Diagrams Contained in a program
        /// </summary>
	    ArrayList m_diagrams;
	    #endregion

        #region Serialized member
        /// <summary>
        /// Diagrams in the program
        /// </summary>
        [BinSerializable(100)]
	    public ArrayList Diagrams { get { return m_diagrams; } set { m_diagrams = value; } }

        /// <summary>
        /// Indicates if Grid is shown or not
        /// </summary>
        [BinSerializable(104)]
        public bool ShowGrid;

        /// <summary>
        /// Not used string
        /// </summary>
        [BinSerializable(101)]
        public string ReserverdString1 = "";

        /// <summary>
        /// Not used string
        /// </summary>
        [BinSerializable(102)]
        public string ReserverdString2 = "";
                
        /// <summary>
        /// Size of the sheet diagram
        /// </summary>
        [BinSerializable(103)]
        public string SheetSize = "356,252";

        /// <summary>
        /// Not used bool
        /// </summary>
        [BinSerializable(105)]
        public bool ReserverdBool2;

        /// <summary>
        /// Not used bool
        /// </summary>
        [BinSerializable(106)]
        public bool ReserverdBool3;

        /// <summary>
        /// Not used array list
        /// </summary>
        [BinSerializable(107)]
        public ArrayList ReserverdArrayList1 = new ArrayList();

        #endregion

        /// <summary>
        /// Type of the program
        /// </summary>
        public override string Type { get { return FBDProgramType; } }

        /// <summary>
	    /// Explicit initialization of variables
	    /// </summary>
	    public FBDProgram () : base ()
	    {
	        m_diagrams = new ArrayList();
            SheetSize = "356,252";
	    }
	
        /// <summary>
        /// Evaluates the real size of the diagrams
        /// </summary>
        /// <returns>the real size of the diagram sheet</returns>
		public Size GetSize()
		{
			Size size = new System.Drawing.Size();
			size.Width = 356;
			size.Height = 252;
			// A null, empty or malformed SheetSize (not exactly two comma-separated parts) falls
			// back to 356 by 252. A part that is not a number makes Int32.Parse throw.
			if (SheetSize != null && SheetSize != "") 
			{
				string [] sizes = SheetSize.Split(',');
				if (sizes.Length == 2)
				{
					size.Width = Int32.Parse(sizes[0]);
					size.Height = Int32.Parse(sizes[1]);
				}
			}
			return size;
		}

        /// <summary>
        /// Sets the cycles of the the code blocks
        /// </summary>
        public override void UpdateCycleTimeSubPrograms()
        {
            if (Diagrams == null)
                return;
            
            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {
                    // PWM blocks are skipped here, so their Cycles value is never derived from the
                    // program cycle time.
                    if ((b is PWMBlockSA) == false)
                    {
                        if (b is CodeBlock)
                        {
                            // The divisor is the PLC scheduling period in milliseconds, so cycles
                            // is how many scheduler ticks fit in one CycleTime. With a CycleTime
                            // of 50 and a 10 ms period, cycles is 5 and the stored value is 4.
                            int cycles = CycleTime / PLC.SchedulingMilliseconds();
                            // Only 1 to 255 is written, because Cycles is a byte holding cycles
                            // minus one. A result of 0 or above 255 leaves the block's previous
                            // Cycles value unchanged.
                            if (cycles > 0 && cycles <= 255)//cycle = 0 means that block will be executed every cycle
                            {
                                ((CodeBlock)b).Cycles = (byte)(cycles - 1);
                            }
                        }
                    }
                }
            }
        }
		
        /// <summary>
        /// Saves a program on it's default name
        /// </summary>
        public override void Save()
        {
            Save(FileName);
        }
        
        /// <summary>
        /// Saves the program on a filename
        /// </summary>
        public override void Save(string filename)
        {
            FileStream fs = new FileStream(filename,FileMode.Create,FileAccess.Write);
            BinarySerializer ser = new BinarySerializer();            
            ser.Serialize(fs,this);
            fs.Close();
        }

        /// <summary>
        /// Loads a program from a file
        /// </summary>
        public static FBDProgram Load(string filename)
        {
            FBDProgram p;
            using (FileStream fs = new FileStream(filename,FileMode.Open,FileAccess.Read))
            {
                BinarySerializer ser = new BinarySerializer();
                p = (FBDProgram)ser.Deserialize(fs);
            }
                        
            // Diagrams are reattached to their program and finished after deserialization. Before
            // this step they have no Parent.
            foreach (Diagram d in p.Diagrams)
            {
                d.Parent = p;
                d.CompleteDeserialize();
            }
            
            return p;
        }  

        /// <summary>
        /// Determines if a program has been changed
        /// </summary>
        public override bool IsChanged()
        {
            try
            {
                // The saved file is read back and both objects are re-serialized with the same
                // serializer, so only serialized members are compared byte by byte.
                FBDProgram p;
                using (FileStream fs = new FileStream(FileName,FileMode.OpenOrCreate,FileAccess.ReadWrite))
                {
                    BinarySerializer ser = new BinarySerializer();
                    p = (FBDProgram)ser.Deserialize(fs);
                }
                
                MemoryStream mspOld = new MemoryStream();
                MemoryStream mspNew = new MemoryStream();
                BinarySerializer ser2 = new BinarySerializer();
                
                ser2.Serialize(mspOld,p);
                ser2.Serialize(mspNew,this);                                                    
    
                mspOld.Position = 0;
                mspNew.Position = 0;
                
                byte[] BuffOld = mspOld.GetBuffer();
                byte[] BuffNew = mspNew.GetBuffer();
                
                mspOld.Close();
                mspNew.Close();
                
                if (BuffOld.Length != BuffNew.Length)
                   return true;
                                   
                for (int i=0;i < BuffOld.Length;i++)
                         if (BuffOld[i] != BuffNew[i])
                            return true;
                
                    return false;
            } 
            catch 
            {
                // Any failure, including a missing or unreadable file, counts as changed. This
                // means the user is asked to save.
                return true;
            }
        }

        /// <summary>
        /// Adjusts changes after a variable has been defined
        /// </summary>
        public void AdjustChanges(Variable v)
        {
            // Earlier messages and compile errors are cleared before local variable blocks are
            // adjusted. Only output produced by this change then decides whether the activities
            // tab is shown.
            App.Clear(false);
            ClearCompile();
                        
            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {
                    if (b is VariableBlock)
                    {
                        VariableBlock vb = (VariableBlock)b;
                        if (vb.Local)
                            vb.AdjustChanges(v,this,PLC);
                    }
                }
            }
            
            // The activities tab is brought forward only when the adjustment produced some output.
            if (App.Messages.Count > 0 || App.Errors.Count > 0 || App.Warnings.Count > 0)
                App.Tab.SelectedTab = App.Activities.Parent as TabPage;
        }

        /// <summary>
        /// Cleans all errors (useful after a compile)
        /// </summary>
        public override void ClearCompile()
        {
            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {
                    b.Error = false;
                    foreach (Pin p in b.Pins)
                        p.Error = false;
                }
            }
        }

        /// <summary>
        /// Compiles the program
        /// </summary>
        public override bool Compile(Compiler compiler)
        {
            m_compiler = compiler;
            
            // The steps run in a fixed order. Ordering and allocation run only when every required
            // connection exists, and HMI data is filled after addresses are assigned.
            if (AnalyzeConnections()) //Analyze the connections to check if they are all connected
            {
                OrderBlocks(); //Execution order
                AllocateModuleIOs(); //Allocates the addresses for the module i/o
                PropagateHMIInfo(); //Useful in this point as we can propagate the data for the support of simulation
                
                return true;
            }
            else
                return false;
        }
        
        /// <summary>
        /// Analyzes the program connections to check if they are all connected
        /// </summary>
        bool AnalyzeConnections()
        {
            bool retValue = true;
            
            App.AddOutputString(App.Resources.GetString("REBUILD_PROGRAM_ANALYZECONNECTIONS"));
            
            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {             
                    foreach (Pin p in b.Pins)
                    {         
                        //Controlla se tutti i pin obbligatori sono connessi
                        if (p.HaveToConnect && !p.Connected)
                        {                                  
                            // A hidden mandatory pin is not reported as unconnected and does not
                            // fail the analysis.
                            if (p.Hide == false) //se il pin e' nascosto inutile segnalare l'errore
                            {
                                App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_PINUNCONNECTED"),p.Text,b.Name),
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),PLC.Name,PLC.Code,Name,d.Name),
                                                       new FBDMessageFinder(p.PinLocation,PLC.Name,Name,d.Name)));
                                p.Error = true;
                                b.Error = true;
                                retValue = false;
                            }
                        }                                                
                                            
                        //Controlla se i terminali delle Variabili sono connessi
                        if (b is VariableBlock && p.Connected)
                        {
                            // A variable block with a connected pin must refer to a variable. An
                            // ID of 0 means none is assigned.
                            if (((VariableBlock)b).VariableID == 0)
                            {
                                App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_VARIABLENOTASSIGNED"),
                                                       String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),PLC.Name,PLC.Code,Name,d.Name),
                                                       new FBDMessageFinder(((Pin)b.Pins[0]).PinLocation,PLC.Name,Name,d.Name)));
                                p.Error = true;
                                b.Error = true;
                                retValue = false;
                            }
                            
                            // An output of a variable block must not drive another variable block
                            // directly. One error is enough per pin, so the loop stops at the
                            // first match.
                            if (p.Output)
                            {
                                foreach (Pin p2 in p)
                                {
                                    if (p2.Parent is VariableBlock)
                                    {
                                        App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_VARIABLEINTERCONNECTED"),
                                                               String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"),PLC.Name,PLC.Code,Name,d.Name),
                                                               new FBDMessageFinder(p.PinLocation,PLC.Name,Name,d.Name)));
                                        p.Error = true;
                                        b.Error = true;
                                        retValue = false;
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            
            return retValue;
        }

        /// <summary>
        /// Orders the blocks of the diagrams
        /// </summary>
        void OrderBlocks()
        {
            // CompilerReorder values: 0 sorts each diagram, 1 sorts by grid X, 2 keeps the order
            // as drawn, 3 uses the block execution-order comparer. Any other value leaves the
            // order as is but still renumbers.
            if (CompilerReorder == 0) //Safe
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_PROGRAM_ORDER"));
                foreach (Diagram d in Diagrams)
                    d.Sort();
            }
            else if (CompilerReorder == 1) //Risky
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_PROGRAM_ORDER"));
                foreach (Diagram d in Diagrams)
                    d.SortGridX();
            }
            else if (CompilerReorder == 2) //Do not reorder
            {
                return;
            }
            else if (CompilerReorder == 3) //Safe using sorting execution order
            {
                App.AddOutputString(App.Resources.GetString("REBUILD_PROGRAM_ORDER"));
                foreach (Diagram d in Diagrams)
                    SortExecutionOrder(d);
            }
            
            // Execution order is renumbered from 1 on each diagram, over code blocks only, in the
            // current list order. With CompilerReorder 2 this loop is never reached, so existing
            // orders stay as they were.
            foreach (Diagram d in Diagrams)
            {
                int order = 1;
                foreach (Block b in d.Blocks)
                {
                    if (b is CodeBlock)
                    {
                        (b as CodeBlock).PrimitiveModule.ExecutionOrder = order;
                        order++;
                    }
                }                        
            }
        }
        
        /// <summary>
        /// Sorts the blocks in the diagram implementing an comparer
        /// </summary>
        void SortExecutionOrder(Diagram d)
        {
            d.Blocks.Sort(new BlockExecutionOrderComparer());
        }
        
        /// <summary>
        /// Allocate all pins connected from input pin
        /// </summary>
        void AllocateAllPinsFromPin(Pin pin)
        {
            int par_count = 0;
            Console.WriteLine("  " + pin.Text);
                foreach (Pin p in pin)
                {
                    Console.WriteLine("      " + p.Text);
                    // Pins that already have an address keep it. Only unallocated pins on the
                    // connection take the source's address, bit and, for arrays, its length when
                    // theirs is 0.
                    if (p.Allocated == false)
                    {
                        p.Address = pin.Address;
                        p.AbsoluteAddress = pin.AbsoluteAddress;
                        p.Bit = pin.Bit;
                        if ((p.Type & Pin.Types.ARRAY) != 0)
                        {
                            if (p.Len == 0)
                                p.Len = pin.Len;
                        }
                        p.Allocated = true;
                        // A cast block whose input receives an address reserves its own storage at
                        // that moment.
                        if (p.Output == false && p.Parent is CastBlock)
                        	((CastBlock)p.Parent).Reserve();
                    }
                    par_count++;
                }
        }
        
        /// <summary>
        /// Useful to propagate addresses also in GET/SET blocks
        /// </summary>
        void PropagateHMIInfo()
        {
            //Find the Variables in the diagrams
            ArrayList variables = new ArrayList();

            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {
                    if (b is VariableBlock)
                        variables.Add(b);
                }
            }

            //Find the variable in the PLC
            foreach (VariableBlock b in variables)
            {
                Variable v = null;
                // Shared variable blocks get no variable here. Non-local IDs are looked up in the
                // PLC; local ones are looked up in the owning FBD program.
                if ((b is SharedVariableBlock) == false)
                {
                    if (b.Local == false)
                        v = PLC.GetVariableByID(b.VariableID);
                    else if (b.Diagram.Parent is FBDProgram)
                        v = ((FBDProgram)b.Diagram.Parent).GetVariableByID(b.VariableID);
                }

                if (v != null)
                {
                    Pin pin = (Pin)b.Pins[0];
                    v.FillPin(pin);

                    // The variable's HMI data is copied to every pin on the connection. Each
                    // receiving block then refreshes its own pins from that data.
                    if (pin.Connected)
                        FillPinRecursive(pin, v);
                }
            }
        }

        void FillPinRecursive(Pin pin, Variable v)
        {
            foreach (Pin p in pin)
            {
                v.FillPin(p);
                p.Parent.FillPinsbyHMI();
            }
        }

        /// <summary>
        /// Allocates the addresses for module i/o 
        /// </summary>
        bool AllocateModuleIOs()
        {
            //Resetto tutti gli indirizzi
            foreach (Diagram d in Diagrams)
            {
                foreach (Block b in d.Blocks)
                {
                    foreach (Pin p in b.Pins)
                        p.ResetAddress();
                }
            }

            // Pass 1 must run after every address has been reset. Pins that come with a fixed
            // address (from primitives, SA modules or casts) then seed their connections first, so
            // pass 2 only allocates what is still free.
            foreach (Diagram d in Diagrams)
            {
                //Passata 1 - I "pin di uscita" nascono con un indirizzo assegnato 
                //quindi lo propaghiamo agli altri pin connessi (di uscita, o in broadcast sui pin di ingresso connessi)
                //fatta dopo il resetAddress() per aver gli indirizzi pronti da propagare
                foreach (Block b in d.Blocks)
                {
                    Console.WriteLine(b.Name);
                    foreach (Pin p in b.Pins)
                    {
                        if (p.Allocated) //aveva un address asociato da Primitives.cs, Modulo SA o Cast
                        {
                            if (p.Output) //out ecc...
                            {
                                AllocateAllPinsFromPin(p);
                            }
                            else if (p.Connected)
                            {
                                // An allocated input that is connected pushes its address back to
                                // the start pin of its connection, so the driving output and every
                                // other pin on the same connection share that address.
                                Pin p_start = p.Connection.FindStartPin;
                                p_start.Allocated = true;
                                p_start.Address = p.Address;
                                p_start.AbsoluteAddress = p.AbsoluteAddress;
                                p_start.Bit = p.Bit;
                                if ((p.Type & Pin.Types.ARRAY) != 0)
                                {
                                    if (p_start.Len == 0)
                                        p_start.Len = p.Len;
                                }
                                AllocateAllPinsFromPin(p_start);
                            }
                        }
                    }
                }

                //Seconda passata
                //Passata 2 - I "pin di uscita" che non avevano un address assegnato
                //ora devono ricevere un indirizzo
                //se ce l'aveva lo hanno ricevuto nella passata precedente
                foreach (Block b in d.Blocks)
                {
                    // Cast blocks are skipped in this pass. Their pins receive addresses only by
                    // propagation from the first pass or from connected pins.
                    if (b is CastBlock == false) //non si deve allocare nulla 
                        foreach (Pin p in b.Pins)
                        {
                            // A pin gets memory if it is connected but has no address yet, or if
                            // it is unconnected and optional. An unconnected mandatory pin gets
                            // none; AnalyzeConnections has already rejected the program in that
                            // case.
                            if ((p.Connected && p.Allocated == false) || (p.Connected == false && p.HaveToConnect == false && p.Allocated == false))
                            {
                                // An input fed from a cast block is not given an address here. The
                                // address must come from the cast side, not travel up from the
                                // input.
                                if (p.Output || p.Connected == false || p.Connection == null || p.Connection.FindStartPin.Parent is CastBlock == false) //non si deve allocare nulla da un cast dal basso verso l'alto
                                {
                                    // When virtual memory is full, an error is reported but the
                                    // pin is still marked allocated and propagated. This lets the
                                    // pass finish and report every overflow in one compile.
                                    if (PLC.Allocate(p) == false)
                                    {
                                        App.AddError(new Error(String.Format(App.Resources.GetString("REBUILD_ERROR_VMEMORYFULL"), p.Text, b.Name),
                                                               String.Format(App.Resources.GetString("REBUILD_CONTEXT_COMPILINGPROGRAM"), PLC.Name, PLC.Code, Name, d.Name),
                                                               new FBDMessageFinder(p.PinLocation, PLC.Name, Name, d.Name)));

                                        p.Error = true;
                                        b.Error = true;
                                    }
                                    p.Allocated = true;
                                    
                                    if (p.Output)
                                    {
                                        AllocateAllPinsFromPin(p);
                                    }
                                    else if (p.Connected && p.Connection != null)
                                    {
                                        Pin p_start = p.Connection.FindStartPin;
                                        p_start.Allocated = true;
                                        p_start.Address = p.Address;
                                        p_start.AbsoluteAddress = p.AbsoluteAddress;
                                        p_start.Bit = p.Bit;
                                        if ((p.Type & Pin.Types.ARRAY) != 0)
                                        {
                                            if (p_start.Len == 0)
                                                p_start.Len = p.Len;
                                        }
                                        AllocateAllPinsFromPin(p_start);
                                    }
                                }
                            }
                        }
                }
            }
            return true;
        }
	}
}
