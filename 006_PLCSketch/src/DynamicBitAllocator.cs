/*
 * Hands out single bits within a region of MaxLength bytes, so its capacity is MaxLength*8 bits.
 * Each allocation is kept as a BitPointer holding a byte index, a bit number and a reference
 * number. Allocate takes the lowest free byte and bit, and GetReference and Deallocate find
 * entries by reference. Later calls reuse freed bits and freed reference numbers.
 */
using System;
using System.Collections;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Descripcion de los punteros dentro de un punteros
	/// En concreto un punteros a un bit
	/// </summary>
	[FileVersion("CFG_V01")]
	public class DynamicBitAllocator
	{
		[BinSerializable(0)] public int MaxLength;
		[BinSerializable(1)] public ArrayList Pointers;
		[BinSerializable(2)] public int Address;

		public DynamicBitAllocator()
		{
			Pointers = new ArrayList();
		}

		#region Gestion de colecciones de punteros
		// Borra las reservas existentes
		public void ClearAllocations()
		{
			Pointers.Clear();
		}
		#endregion

		public int FreeBitSpace()
		{
			return (MaxLength*8) - UsedBitSpace();
		}

		public int UsedBitSpace()
		{
			return Pointers.Count;
		}

		/// <summary>
		/// Returns the smallest positive number that no entry uses; for example, with references 1
		/// and 3 present it returns 2.
		/// </summary>
		private int GetNewReference()
		{
			bool GetOne;
			for (int i = 1; i < Int32.MaxValue; i++)
			{
				GetOne = false;
				for (int j = 0; j < Pointers.Count; j++)
					if (((BitPointer)Pointers[j]).Reference == i)
					{
						GetOne = true;
						break;
					}
				
				if (GetOne == false)
					return i;
			}
			return 0;
		}

		public BitPointer GetReference(int reference)
		{
			for (int i = 0; i < Pointers.Count; i++)
				if (((BitPointer)Pointers[i]).Reference == reference)
					return (BitPointer)Pointers[i];
			return null;
		}

		// Reserva un puntero a bit en un punteros
		public bool Allocate(out int pointer, out byte bit, out int reference)
		{
			BitPointer Pointer = null;
			bool Exists = false;

			reference = 0;
			pointer = 0;
			bit = 0;

			// First fit: scans bytes in order and bits 0 to 7 within each byte. The inner break
			// stops at the first free bit, and the outer check then ends the scan. With byte 0
			// full and bit 0 of byte 1 taken, the result is byte 1, bit 1.
			for (int i = 0; i < this.MaxLength; i++)
			{
				for (int j = 0; j < 8; j++)
				{
					Exists = false;
					foreach (BitPointer p in Pointers)
						if ((p.Value == i) && (p.Bit == j))
						{
							Exists = true;
							break;
						}
				
					if (Exists == false)
					{
						Pointer = new BitPointer();
						Pointer.Value = i;
						Pointer.Bit = (byte)j;
						pointer = i;
						bit = (byte)j;
						Pointer.Reference = GetNewReference();
						reference = Pointer.Reference;
						Pointers.Add(Pointer);
						break;
					}
				}
				if (Exists == false)
					break;
			}
			// If no bit is free, or MaxLength is 0, Pointer stays null: the outputs remain 0 and
			// the call returns false.
			if (Pointer == null)
				return false;

			return true;
		}

		// Elimina un puntero a bit de la lista
		public bool Deallocate(int reference)
		{
			for (int i = 0; i < Pointers.Count; i++)
				if (((BitPointer)Pointers[i]).Reference == reference)
				{
					Pointers.RemoveAt(i);
					return true;
				}
			return false;
		}
	}
}
