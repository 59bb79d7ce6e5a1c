using System;
using System.Collections;
using System.IO;

using LorleLor.Serialization;

namespace PLCSketch
{
	/// <summary>
	/// Summary description for StructType.
    /// AAH pò contenere delle strutture e quindi è il modo per
    /// costruire una lista atomica
	/// </summary>
	[FileVersion("CFG_V01")]
	public class StructType : Atom, ICloneable
	{
		#region "Constructor(s)"
        #region ";" StructType(.ctor)
		/// <summary>
		/// Atoms starts empty, so Len() returns 0 until atoms are added.
		/// </summary>
		public StructType()
		{
			Name		= "";
			Remark		= "";

			ReservedStr1 = "";
            ReservedStr2 = "";
			Atoms		= new ArrayList();
		}
        #endregion ";" StructType(.ctor)
		#endregion

		#region "Serialized data member(s)"
		[BinSerializable(100)]
		public ArrayList Atoms;

		[BinSerializable(101)]
		public string ReservedStr1;

		[BinSerializable(102)]
		public string ReservedStr2;

		[BinSerializable(103)]
		public int ReservedInt1;

		[BinSerializable(104)]
		public int ReservedInt2;
        #endregion

        #region "Method(s)"
        #region ";" Len
        /// <summary>
		/// Calcola la lunghezza di una struttura
		/// </summary>
		/// <returns>Lunghezza di una struttura.</returns>
		public override int Len ()
		{
            // Total length is the sum of member lengths with no padding; nested structures add
            // their own total.
            int canTotalLen = 0;
            foreach (Atom item in this.Atoms)
			{
				canTotalLen += item.Len();
			}
			return( canTotalLen );
        }
        #endregion ";" Len

        #region ";" IsEqual
        /// <summary>
        /// Confronta se una variabile è uguale ad un'altra.
        /// Nella comparazione non viene presa in considerazione la dimensione o numero dei bytes.
        /// Verifica se il numero di elementi sono uguali, e che siano dello stesso tipo come:
        /// Strutture, Variabili.
        /// Se trova che l'atomo è diverso non prosegue nel controllo, e ritorna false.
        /// </summary>
        /// <param name="strtocmp">Struttura da confrontare.</param>
        /// <returns>True, se la struttura è uguale alla attuale; False altrimenti.</returns>
        public override bool IsEqual(Atom strtocmp)
        {
            // The argument is cast to StructType, so passing a plain Atom throws
            // InvalidCastException.
            if (this.Atoms.Count != ((StructType)strtocmp).Atoms.Count)
            {
                // Non sono dello stesso tipo
                return (false);
            }

            // Members are compared in order, so the same members in another order do not count as
            // equal.
            for (int index = 0; index < this.Atoms.Count; index++)
            {
                if (!((Atom)this.Atoms[index]).IsEqual((Atom)((StructType)strtocmp).Atoms[index]))
                {
                    return (false);
                }
            }

            return true;
        }
        #endregion ";" IsEqual

        #region ";" Clone
		/// <summary>
		/// The deep copy through serialization also duplicates every atom in the list.
		/// </summary>
		public Object Clone()
		{
			MemoryStream	memoryStream	= new MemoryStream();
			BinarySerializer binSerializer	= new BinarySerializer();
			binSerializer.Serialize(memoryStream, this);
			memoryStream.Position			= 0;

			StructType	vars = (StructType) binSerializer.Deserialize(memoryStream);
			memoryStream.Close();

			return vars;
        }
        #endregion ";" Clone

        #region ";" AddAtom
        /// <summary>
        /// Aggiunge una variabile dichiarata nella struttura.
        /// </summary>
        /// <param name="name">Nome della variabile nella struttura.</param>
        /// <param name="remark">Commento della variabile.</param>
        /// <param name="type">Tipo della variabile dichiarata nella stuttura.</param>
        public void AddAtom(string name, string remark, RalroVio.Controls.Pin.Types type)
        {
            Atom atom = new Atom();
            atom.Name = name;
            atom.Remark = remark;

            // Pezza perchè a volte il tipo viene passare come DIG
            if (type == RalroVio.Controls.Pin.Types.DIGITAL)
            {
                atom.Type = RalroVio.Controls.Pin.Types.UINT8;
            }
            else
            {
                atom.Type = type;
            }

            this.Atoms.Add(atom);
        }
        #endregion ";" AddAtom

        #region ";" GetAtom
        /// <summary>
        /// Ritorna una variabile che fà parte della struttura.
        /// </summary>
        /// <param name="name">Nome della variabile.</param>
        /// <returns>Nuova istanza da Atom());</returns>
        public Atom GetAtom(string name)
        {
            foreach (Atom item in this.Atoms)
            {
                // Names are compared without case, and the first match is returned when names
                // repeat.
                if (item.Name.ToUpper() == name.ToUpper())
                {
                    return item;
                }
            }

            // Null means no member with that name.
            return null;
        }
        #endregion ";" GetAtom
        #endregion "Method(s)"
	}
}
