using System;
using System.Collections;
using LorleLor;
using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Descripcion de los punteros dentro de un punteros
	/// </summary>
	[FileVersion("CFG_V01")]
	public class DynamicAllocator
	{
		[BinSerializable(0)] public int MaxLength;
		[BinSerializable(1)] public ArrayList Pointers;
		[BinSerializable(2)] public int Address;

		public DynamicAllocator()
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

		/// <summary>
		/// Smallest positive unused reference. A zero-length allocation also reports 0.
		/// </summary>
		private int GetNewReference()
		{
			bool GetOne;
			for (int i = 1; i < Int32.MaxValue; i++)
			{
				GetOne = false;
				for (int j = 0; j < Pointers.Count; j++)
					if (((Pointer)Pointers[j]).Reference == i)
					{
						GetOne = true;
						break;
					}
				
				if (GetOne == false)
					return i;
			}
			return 0;
		}

		public Pointer GetReference(int reference)
		{
			for (int i = 0; i < Pointers.Count; i++)
				if (((Pointer)Pointers[i]).Reference == reference)
					return (Pointer)Pointers[i];
			return null;
		}

		// Calcula el espacio libre
		public int FreeSpace()
		{
			return this.MaxLength - UsedSpace();
		}

		// Calcula el espacio utilizado
		public int UsedSpace()
		{
			int UsedBytes = 0;

			foreach (Pointer O in this.Pointers)
				UsedBytes += O.Length;

			return UsedBytes;
		}

		// Elimina un puntero de la lista
		public bool Deallocate(int reference)
		{
			for (int i = 0; i < Pointers.Count; i++)
				if (((Pointer)Pointers[i]).Reference == reference)
				{
					Pointers.RemoveAt(i);
					return true;
				}
			return false;
		}

		// Reserva un puntero dentro de un punteros, para ello busca hueco entre todos los punteros.
		public bool Allocate(int len, out int pointer, out int reference)
		{
			// El algoritmo se basa en que la lista está ordenada
			// La lista usa el indicador de punteros de memoria para ordenar
			// Por lo tanto, en el peor caso realiza un sort cada vez que pedimos hueco
			Pointers.Sort();
			pointer = -1;

			// Caso de tamaño cero
			if (len == 0)
			{
                pointer = 0;
                reference = 0;
                return true;
			}

			
			Pointer P;
			int i = 0;
			reference = 0;
			// Primero asignamos los cachitos peuqños de memoria
			if (Pointers.Count >= 1)
				if (((Pointer)Pointers[0]).Value >= len)
				{
					P = new Pointer();
					P.Value = 0;
					P.Length = len;
					P.Reference = GetNewReference();
					Pointers.Insert(0, P);
					pointer = P.Value;
					reference = P.Reference;
					return true;
				}
			// Next, the first gap between neighbours that is big enough. For example, blocks at
			// 0+4 and 10 leave a gap of 6 at offset 4.
			while ((i < Pointers.Count - 1) && (pointer == -1))
			{
				if (((Pointer)Pointers[i+1]).Value - (((Pointer)Pointers[i]).Value + ((Pointer)Pointers[i]).Length) >= len)
				{
					P = new Pointer();
					P.Value = ((Pointer)Pointers[i]).Value + ((Pointer)Pointers[i]).Length;
					P.Length = len;
					P.Reference = GetNewReference();
					Pointers.Insert(i+1, P);
					pointer = P.Value;
					reference = P.Reference;
					return true;
				}
				i++;
			}
			// Otherwise the new block goes after the last one, or at 0 when the list is empty.
			if (Pointers.Count == 1)
			{
				if (((Pointer)Pointers[0]).Value >= len)
					pointer = 0;
				else 
					pointer = ((Pointer)Pointers[Pointers.Count-1]).Value + ((Pointer)Pointers[Pointers.Count-1]).Length;
			}
			else
				if (Pointers.Count == 0)
					pointer = 0;
				else
					if (((Pointer)Pointers[0]).Value >= len)
						pointer = 0;
					else
						pointer = ((Pointer)Pointers[Pointers.Count-1]).Value + ((Pointer)Pointers[Pointers.Count-1]).Length;
			
			// comprueba error por tamaño
			if (((pointer + len) - 1) > (this.MaxLength - 1))
				return false;

			// Inserta y ordena puntero
			P = new Pointer();
			P.Length = len;
			P.Reference = GetNewReference();
			P.Value = pointer;
			reference = P.Reference;
			this.Pointers.Add(P);
			Pointers.Sort();

			return true;
		}
	}
}
