/*
 * Assigns and releases storage for a PLC's memory variables across eight areas: a byte area and a
 * bit area for each of four memory kinds (volatile, shared, non-volatile and constant). Allocate
 * picks the area from the variable's memory kind and whether it is discrete. It stores the handle
 * the area returns and builds a text address from the area prefix and offset. The Deallocate
 * overloads hand that handle back to the area chosen by a memory kind and by the pin type the
 * variable had when it was allocated. The rest checks board slot occupancy and clamps the
 * scheduler cycle to at least 2 ms.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Resources;
using CalvoRix.Lib;
using LorleLor.Serialization;
using RalroVio.Controls;
using Microsoft.Win32;
using System.Drawing.Design;
using SelriVo;
using SelriVo.IO;

namespace PLCSketch
{
	/// <summary>
	/// PLC Content
	/// </summary>
	public partial class PLC : System.ICloneable, System.IComparable
	{
		#region "Memory Allocation"
		/// <summary>
		/// Only the block whose memory kind matches v.MemoryType runs. Inside it, discrete
		/// variables take one bit from the bit area and every other type takes v.ByteLen bytes from
		/// the byte area.
		/// </summary>
		public void Allocate(MemoryVariable v)
        {
            // -1 means "not allocated". It stays there when the area is full or when the memory
            // kind matches none of the four blocks.
            v.Reference = -1;

            int address; byte bitaddress; int reference;

            // Allocazzione memoria di programma
            if (v.MemoryType == Variable.MemoryTypes.VOLATILE)
            {
                // A bit area returns both a byte address and a bit position, so discrete addresses
                // have three parts.
                if (v.Type == Pin.Types.Discrete)
                {
                    if (this.VVBitArea.Allocate(out address, out bitaddress, out reference))
                    {
                        v.Reference = reference;
                        // Example: byte 3, bit 5 gives "VVB.3.5". The reference kept here is what
                        // Deallocate later passes back to this same area.
                        v.Address = "VVB." + address + "." + bitaddress;
                    }
                    else
                    {
                        // On a full area the user sees an error box built from the area's
                        // MaxLength and the variable name. Address keeps its previous value and
                        // Reference stays -1.
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.VVBitArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    // The byte area needs the size, so v.ByteLen must already match v.Type before
                    // this call.
                    if (this.VVArea.Allocate(v.ByteLen, out address, out reference))
                    {
                        v.Reference = reference;
                        // Example: a byte offset of 12 gives "VV.12", with no bit part.
                        v.Address = "VV." + address;
                    }
                    else
                    {
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), VVArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }

			// Allocazzione memoria di programma condivisa
			if (v.MemoryType == Variable.MemoryTypes.SHARED)
			{
				// Shared variables follow the same pattern as volatile ones, using the SVB and SV
				// prefixes.
				if (v.Type == Pin.Types.Discrete)
				{
					if (this.SVBitArea.Allocate(out address, out bitaddress, out reference))
					{
						v.Reference = reference;
						v.Address = "SVB." + address + "." + bitaddress;
					}
					else
					{
						MessageBox.Show(
							String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.SVBitArea.MaxLength, v.Name),
							App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
				else
				{
					if (this.SVArea.Allocate(v.ByteLen, out address, out reference))
					{
						v.Reference = reference;
						v.Address = "SV." + address;
					}
					else
					{
						MessageBox.Show(
							String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.SVArea.MaxLength, v.Name),
							App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
					}
				}
			}

			// Allocazzione memoria NON volatile
            if (v.MemoryType == Variable.MemoryTypes.NOTVOLATILE)
            {
                // Non-volatile variables use the NVVB and NVV prefixes.
                if (v.Type == Pin.Types.Discrete)
                {
                    if (this.NVVBitArea.Allocate(out address, out bitaddress, out reference))
                    {
                        v.Reference = reference;
                        v.Address = "NVVB." + address + "." + bitaddress;
                    }
                    else
                    {
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.NVVBitArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    if (this.NVVArea.Allocate(v.ByteLen, out address, out reference))
                    {
                        v.Reference = reference;
                        v.Address = "NVV." + address;
                    }
                    else
                    {
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.NVVArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }

			// Allocazzione memoria Costanti
            if (v.MemoryType == Variable.MemoryTypes.ROM)
            {
                // Constants of the ROM kind use the CVB and CV prefixes.
                if (v.Type == Pin.Types.Discrete)
                {
                    if (this.CVBitArea.Allocate(out address, out bitaddress, out reference))
                    {
                        v.Reference = reference;
                        v.Address = "CVB." + address + "." + bitaddress;
                    }
                    else
                    {
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.CVBitArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                else
                {
                    if (this.CVArea.Allocate(v.ByteLen, out address, out reference))
                    {
                        v.Reference = reference;
                        v.Address = "CV." + address;
                    }
                    else
                    {
                        MessageBox.Show(
                            String.Format(App.Resources.GetString("MESSAGE_CANNOTALLOCATEVARIABLE_MEMORYFULL"), this.CVArea.MaxLength, v.Name),
                            App.Resources.GetString("MESSAGE_CAPTION_VARIABLEALLOCATION"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
            }
		}

		/// <summary>
		/// The caller passes the type the variable had at allocation, not its current type. If the
		/// type changed from discrete to numeric, the handle must return to the bit area that
		/// issued it. Choosing by v.Type would free it in the wrong area.
		/// </summary>
		public void Deallocate(MemoryVariable v, Pin.Types oldtype)
		{
			// The pairs of conditions exclude each other, so at most one area receives the
			// reference.
			if (v.MemoryType == Variable.MemoryTypes.VOLATILE && oldtype != Pin.Types.Discrete)
            {
                this.VVArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.VOLATILE && oldtype == Pin.Types.Discrete)
            {
                this.VVBitArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.NOTVOLATILE && oldtype != Pin.Types.Discrete)
            {
                this.NVVArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.NOTVOLATILE && oldtype == Pin.Types.Discrete)
            {
                this.NVVBitArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.ROM && oldtype != Pin.Types.Discrete)
            {
                this.CVArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.ROM && oldtype == Pin.Types.Discrete)
            {
                this.CVBitArea.Deallocate(v.Reference);
            }
			if (v.MemoryType == Variable.MemoryTypes.SHARED && oldtype != Pin.Types.Discrete)
			{
				this.SVArea.Deallocate(v.Reference);
			}
			if (v.MemoryType == Variable.MemoryTypes.SHARED && oldtype == Pin.Types.Discrete)
			{
				this.SVBitArea.Deallocate(v.Reference);
			}
			// After release, Reference is 0 and Address is "??", whatever memory kind was used. A
			// call with an unknown memory kind still resets both fields.
			v.Reference = 0;
            v.Address = "??";
        }

		/// <summary>
		/// This overload takes the memory kind as an argument and ignores v.MemoryType. That lets a
		/// caller free the old area after the variable's memory kind has already been changed, and
		/// then call Allocate for the new one.
		/// </summary>
		public void Deallocate(MemoryVariable v, Variable.MemoryTypes memtype, Pin.Types oldtype)
		{
			// The same eight-way selection as the overload above, driven by memtype.
			if (memtype == Variable.MemoryTypes.VOLATILE && oldtype != Pin.Types.Discrete)
            {
                this.VVArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.VOLATILE && oldtype == Pin.Types.Discrete)
            {
                this.VVBitArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.NOTVOLATILE && oldtype != Pin.Types.Discrete)
            {
                this.NVVArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.NOTVOLATILE && oldtype == Pin.Types.Discrete)
            {
                this.NVVBitArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.ROM && oldtype != Pin.Types.Discrete)
            {
                this.CVArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.ROM && oldtype == Pin.Types.Discrete)
            {
                this.CVBitArea.Deallocate(v.Reference);
            }
			if (memtype == Variable.MemoryTypes.SHARED && oldtype != Pin.Types.Discrete)
			{
				this.SVArea.Deallocate(v.Reference);
			}
			if (memtype == Variable.MemoryTypes.SHARED && oldtype == Pin.Types.Discrete)
			{
				this.SVBitArea.Deallocate(v.Reference);
			}
			// The reset here has the same effect as in the other overload.
			v.Reference = 0;
            v.Address = "??";
        }

		#endregion

		#region GetCPUDescription
		/// <summary>
		/// Returns a fixed model string. Because the method is virtual, derived PLC types can
		/// report their own.
		/// </summary>
		public virtual string GetCPUDescription() { return "CPU-1664"; }
		#endregion

		#region Slot
		/// <summary>
		/// Verifica se lo slot è attualemente occupato
		/// </summary>
		public bool SlotEmpty(int k)
		{
			// Only local boards are compared by Slot, so a remote board whose RemoteSlot is k does
			// not occupy local slot k. With no boards, every slot counts as empty.
			foreach(Board b in Boards)
				if (!b.Remote && b.Slot == k)
					return false;
			return true;
		}
		/// <summary>
		/// Verifica se lo slot remoto è attualemente occupato
		/// </summary>
		public bool SlotRemoteEmpty(int k)
		{
			// The mirror of SlotEmpty: only boards flagged Remote are compared, by RemoteSlot.
			foreach(Board b in Boards)
				if (b.Remote && b.RemoteSlot == k)
					return false;
			return true;
		}
		#endregion

		#region Compilazione
		public void Compile(ArrayList programs)
		{
		}

		public virtual int SchedulingMilliseconds()
		{
			// The configured cycle is cast to int and held at 2 ms or more. Example: a cycle of 1
			// gives 2, and 10 stays 10.
			return Math.Max((int) this.Settings.Scheduler.SchedulerCycle, 2);
		}

		public int SchedulingMilliseconds(int cycle)
		{
			// Applies the same lower bound to a given value. Example: 0 or any negative cycle
			// gives 2.
			return Math.Max(cycle, 2);
		}

		#endregion
	}
}
