/*
 * Diagram blocks that stand for a PLC variable, tied to it only by VariableID and built around one
 * pin, pins[0], whose Output flag decides whether the block reads or writes. Local chooses a
 * lookup in the program or in the PLC. The IO and exchange subclasses change that scope and the
 * shape, and for TX and RX the table that is searched. AdjustChanges receives an edited variable
 * and copies its attributes onto the pin. When the pin is unwired, mismatches are corrected and
 * reported as messages; when it is wired, they are reported as warnings and the binding is dropped
 * through ResetVariable.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using RalroVio;
using LorleLor;
using LorleLor.Serialization;
using RalroVio.Controls;
using static RalroVio.Controls.Drawable;
using SelriVo.Designer;

namespace PLCSketch
{
	/// <summary>
	/// Descripcion de Variables de un PLC
	/// </summary>
	[FileVersion("CFG_V01")]
	public class VariableBlock : SketchBlock
	{
		[BinSerializable(200)] public int VariableID;
		[BinSerializable(201)] public bool Local;
		// Name para cuando se resetea la variable
		public string OldName;

		#region Metodos
		public VariableBlock() : base()
		{
			this.Local = true;
			this.VariableID = 0;
			this.NumerableName = false;
			Help1 = "variables_intro.htm";
			Help2 = "variables_intro.htm";
			BlockShape = BlockShapes.siBusCoil;
			this.DrawPinsName = false;
		}

		/// <summary>
		/// pins must hold at least one Pin, since the first one is marked FixAllocation. Unlike the
		/// parameterless constructor, this one sets no help pages and leaves NumerableName
		/// untouched.
		/// </summary>
		public VariableBlock(
			string name,
			ArrayList pins) :base()
		{
			this.Local = true;
			this.VariableID = 0;
			BlockShape = BlockShapes.siBusCoil;
			((Pin)pins[0]).FixAllocation=true;
			this.DrawPinsName = false;

			Name = name;
			Pins = pins;
		}

		/// <summary>
		/// A block whose pin is not an output takes its value from the diagram, that is, it writes
		/// the variable.
		/// </summary>
		public bool IsWrite()
		{
			return !((Pin)Pins[0]).Output;
		}

		/// <summary>
		/// Only an unconnected pin is flipped. Output inverts, Column swaps between 0 and 999 (any
		/// other value becomes 999), and HaveToConnect becomes the opposite of the new Output.
		/// </summary>
		public void Change()
		{
			if (!((Pin)Pins[0]).Connected)
			{
				((Pin)Pins[0]).Output = !((Pin)Pins[0]).Output;
				if (((Pin)Pins[0]).Column == 999)
					((Pin)Pins[0]).Column = 0;
				else
					((Pin)Pins[0]).Column = 999;
				if (((Pin)Pins[0]).Output)
					((Pin)Pins[0]).HaveToConnect = false;
				else
					((Pin)Pins[0]).HaveToConnect = true;
			}
		}

		public void AdjustChanges(Variable v, Program program, PLC PLC)
		{
			if (this.VariableID == v.ID)
			{
				// Comprueba si donde apunta se corresponde con globales o locales
				Variable CheckV = GetVariable(program);
				// The ID must match first. The variable is then resolved in this block's own scope
				// and must be the very same object as v, so an edit to a variable in the other
				// scope that has an equal ID leaves this block alone.
				if (CheckV != null)
					if (CheckV == v)
					{
						// El nombre y comentario se editan aunque estén conectadas
						Remark = v.Remark;

						((Pin)Pins[0]).AbsoluteAddress = v.AbsoluteAddress;
						((Pin)Pins[0]).Address = v.Address;
						((Pin)Pins[0]).Bit = (byte)v.Bit;
						((Pin)Pins[0]).Len = v.Len;

						((Pin)Pins[0]).Formula = v.Formula;
						((Pin)Pins[0]).InvFormula = v.InvFormula;
						((Pin)Pins[0]).EU = v.EU;
						((Pin)Pins[0]).MinValue = v.MinValue;
						((Pin)Pins[0]).MaxValue = v.MaxValue;

						((Pin)Pins[0]).ZeroText = v.ZeroText;
						((Pin)Pins[0]).OneText = v.OneText;
						((Pin)Pins[0]).Deadband = v.Deadband;
						((Pin)Pins[0]).Digits = v.Digits;

						// Shared-memory variables are shown with their source as two hex digits;
						// for example, source 10 and name T1 give PLC0A:T1.
						if (v is SharedMemoryVariable)
							Name = String.Format("PLC{0:X2}:{1}", ((SharedMemoryVariable)v).Source, v.Name);
						else
							Name = v.Name;

						// Comprueba si esta conectado
						if (!((Pin)Pins[0]).Connected)
						{
							// Actualiza tipo de dato
							if (((Pin)Pins[0]).Type != v.Type)
							{
								((Pin)Pins[0]).Type = v.Type;
								// Unwired pin: the pin takes the variable's type, and the message
								// carries the pin location so it can be found.
								App.AddMessage(
									new Message(
									String.Format(App.Resources.GetString("EDITING_MESSAGE_TYPEMISMATCH_CHANGEVARIABLE"), v.Name),
									String.Format(App.Resources.GetString("EDITING_CONTEXT_FBD"), PLC.Name, PLC.Code, program.Name, Diagram.Name),
									new FBDMessageFinder(
									((Pin)Pins[0]).PinLocation, PLC.Name, program.Name, Diagram.Name)
									)
									);
							}

							// Avisa de que está cambiando la dirección de la variable
							if ((!((Pin)Pins[0]).Output) && (!v.Writeable))
							{
								// A write pin on a read-only variable is turned into a read pin.
								// Change acts here because this branch only runs for an
								// unconnected pin.
								Change();
								App.AddMessage(
									new Message(
									String.Format(App.Resources.GetString("EDITING_MESSAGE_BADDIRECTION_CHANGEVARIABLE"), v.Name),
									String.Format(App.Resources.GetString("EDITING_CONTEXT_FBD"), PLC.Name, PLC.Code, program.Name, Diagram.Name),
									new FBDMessageFinder(
									((Pin)Pins[0]).PinLocation, PLC.Name, program.Name, Diagram.Name)
									)
									);
							}
						}
						else
						{
							// Actualiza tipo de dato
							if (((Pin)Pins[0]).Type != v.Type)
							{
								// Wired pin: nothing on the pin changes type; the mismatch is only
								// reported and the block is unbound. The return skips the
								// direction check, so at most one warning is added.
								App.AddWarning(
									new Warning(
									String.Format(App.Resources.GetString("EDITING_WARNING_TYPEMISMATCH_CHANGEVARIABLE"), v.Name),
									String.Format(App.Resources.GetString("EDITING_CONTEXT_FBD"), PLC.Name, PLC.Code, program.Name, Diagram.Name),
									new FBDMessageFinder(
									((Pin)Pins[0]).PinLocation, PLC.Name, program.Name, Diagram.Name)
									)
									);
								ResetVariable();
								return;
							}

							// Avisa de que está cambiando la dirección de la variable
							if ((!((Pin)Pins[0]).Output) && (!v.Writeable))
							{
								App.AddWarning(
									new Warning(
									String.Format(App.Resources.GetString("EDITING_WARNING_BADDIRECTION_CHANGEVARIABLE"), v.Name),
									String.Format(App.Resources.GetString("EDITING_CONTEXT_FBD"), PLC.Name, PLC.Code, program.Name, Diagram.Name),
									new FBDMessageFinder(
									((Pin)Pins[0]).PinLocation, PLC.Name, program.Name, Diagram.Name)
									)
									);
								ResetVariable();
							}
						}
					}
			}
		}

		/// <summary>
		/// Local blocks search the program's variables and all others the PLC's. The exchange TX
		/// and RX blocks override this lookup.
		/// </summary>
		public virtual Variable GetVariable(Program program)
		{
			return (Local) ? program.GetVariableByID(VariableID) : program.PLC.GetVariableByID(VariableID);
		}

		/// <summary>
		/// Saves the name that AdjustChanges has just refreshed, then shows ?? and clears
		/// VariableID to 0.
		/// </summary>
		public void ResetVariable()
		{
			OldName = Name;
			Name = "??";
			VariableID = 0;
		}
		#endregion
	}

	/// <summary>
	/// Descripcion de Variables Compartidas del PLC
	/// </summary>
	[FileVersion("CFG_V01")]
	public class SharedVariableBlock : VariableBlock
	{
		/// <summary>
		/// The shape depends on the constructor: siBusCoilInv here and siVariable for the named
		/// one.
		/// </summary>
		public SharedVariableBlock() : base()
		{
			BlockShape = BlockShapes.siBusCoilInv;
		}

		public SharedVariableBlock(
			string name,
			ArrayList pins) :base(name, pins)
		{
			BlockShape = BlockShapes.siVariable;
		}
	}
	
	/// <summary>
	/// Descripcion de IOs del PLC
	/// </summary>
	[FileVersion("CFG_V01")]
	public class IOBlock : VariableBlock
	{
		#region Metodos
		/// <summary>
		/// IO blocks are not local, so GetVariable searches the PLC rather than the program.
		/// </summary>
		public IOBlock() : base()
		{
			this.Local = false;
			this.VariableID = 0;
			Help1 = "plc_listio.htm";
			Help2 = "plc_listio.htm";
			BlockShape = BlockShapes.siIO;
			this.DrawPinsName = false;
		}

		public IOBlock(
			string name,
			ArrayList pins) :base()
		{
			this.Local = false;
			this.VariableID = 0;
			((Pin)pins[0]).FixAllocation=true;
			BlockShape = BlockShapes.siIO;
			this.DrawPinsName = false;

			Name = name;
			Pins = pins;
		}
		#endregion
	}
	
	/// <summary>
	/// Descripcion de IOs extendidas del PLC
	/// </summary>
	[FileVersion("CFG_V01")]
	public class XIOBlock : IOBlock
	{
		#region Metodos
		public XIOBlock() : base()
		{
			this.Local = false;
			this.VariableID = 0;
			Help1 = "plc_listio.htm";
			Help2 = "plc_listio.htm";
			BlockShape = BlockShapes.siIO;
			this.DrawPinsName = false;
		}

		public XIOBlock(
			string name,
			ArrayList pins) :base()
		{
			this.Local = false;
			this.VariableID = 0;
			((Pin)pins[0]).FixAllocation=true;
			BlockShape = BlockShapes.siIO;
			this.DrawPinsName = false;

			Name = name;
			Pins = pins;
		} 
		#endregion
	}

	/// <summary>
	/// Descripcion de IOs extendidas de intercambio con otros PLCs
	/// </summary>
	[FileVersion("CFG_V01")]
	public class XExchangeIOBlock : IOBlock
	{
		#region Metodos
		/// <summary>
		/// Drawn as siVariable instead of siIO; the scope stays PLC-wide.
		/// </summary>
		public XExchangeIOBlock() : base()
		{
			this.Local = false;
			this.VariableID = 0;
			Help1 = "plc_listio.htm";
			Help2 = "plc_listio.htm";
			BlockShape = BlockShapes.siVariable;
			this.DrawPinsName = false;
		}

		public XExchangeIOBlock(
			string name,
			ArrayList pins) :base()
		{
			this.Local = false;
			this.VariableID = 0;
			((Pin)pins[0]).FixAllocation=true;
			BlockShape = BlockShapes.siVariable;
			this.DrawPinsName = false;

			Name = name;
			Pins = pins;
		} 
		#endregion
	}

	/// <summary>
	/// Descripcion de IOs extendidas de TX del intercambio con otros PLCs
	/// </summary>
	[FileVersion("CFG_V01")]
	public class XExchangeIOTXBlock : XExchangeIOBlock
	{
		#region Metodos
		public XExchangeIOTXBlock() : base()
		{
		}

		public XExchangeIOTXBlock(
			string name,
			ArrayList pins) :base(name, pins)
		{
		}

		/// <summary>
		/// Searches the TX exchange table, and only for DDCWce and DDCCompact PLCs. Any other PLC
		/// gives null, which makes AdjustChanges leave the block untouched.
		/// </summary>
		public override Variable GetVariable(Program program)
		{
			if (program.PLC is DDCWce)
				return ((DDCWce)program.PLC).GetVariableTXByID(VariableID);
			else if (program.PLC is DDCCompact)
				return ((DDCCompact)program.PLC).GetVariableTXByID(VariableID);
			else
				return null;
		} 
		#endregion
	}

	/// <summary>
	/// Descripcion de IOs extendidas de RX del intercambio con otros PLCs
	/// </summary>
	[FileVersion("CFG_V01")]
	public class XExchangeIORXBlock : XExchangeIOBlock
	{
		#region Metodos
		public XExchangeIORXBlock() : base()
		{
		}

		public XExchangeIORXBlock(
			string name,
			ArrayList pins) :base(name, pins)
		{
		}

		/// <summary>
		/// Same as the TX block, but searches the RX exchange table.
		/// </summary>
		public override Variable GetVariable(Program program)
		{
			if (program.PLC is DDCWce)
				return ((DDCWce)program.PLC).GetVariableRXByID(VariableID);
			else if (program.PLC is DDCCompact)
				return ((DDCCompact)program.PLC).GetVariableRXByID(VariableID);
			else
				return null;
		} 
		#endregion
	}
}
