/*
 * Holds one diagram's blocks, connections and text cells in three ArrayLists, together with the
 * numbered BinSerializable fields that BinarySerializer writes in Save and Clone and reads back in
 * Load and Clone. Load and Clone return the object straight from the serializer, and
 * CompleteDeserialize is what then sets every block's Diagram, links its pins, completes
 * sub-diagrams and lets each connection finish. New pin and connection IDs are the smallest
 * positive number still free. LibBlockDiagram and LibDiagram add serialized fields of their own
 * under keys 300 to 303 and 100 to 101, clear of the base keys 0 to 8.
 */
using System;
using System.IO;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using LorleLor.Serialization;

namespace RalroVio.Controls
{
	[FileVersion("CFG_V01")]
	public class Diagram
	{
		/// <summary>
		/// Not serialized; only the constructor that takes a parent sets it.
		/// </summary>
		public object Parent;

		private ArrayList m_blocks;
		private ArrayList m_connections;
		private ArrayList m_textcells;

		public int Index;

		[BinSerializable(0)]
		public ArrayList Blocks
		{
			get{ return m_blocks; }
			set{ m_blocks = value; }
		}

        [BinSerializable(1)]
		public ArrayList Connections
		{
			get{ return m_connections; }
			set{ m_connections = value; }
		}

        [BinSerializable(2)]
		public ArrayList TextCells
		{
			get{ return m_textcells; }
			set{ m_textcells = value; }
		}

        [BinSerializable(3)]
        public int ImageIndex;
        [BinSerializable(4)]
        public string Name;
        [BinSerializable(5)]
        public int ConditionalAddress;
        [BinSerializable(6)]
        public byte ConditionalMask;
        [BinSerializable(7)]
        public byte Cycles;
        [BinSerializable(8)]
        public bool Print;

		/// <summary>
		/// Name starts as "1" and ImageIndex as 1, and Print keeps the bool default false.
		/// </summary>
		public Diagram()
		{
            ConditionalAddress = 0;
            ConditionalMask = 0;
            Cycles = 0;
			m_textcells = new ArrayList();
            m_blocks = new ArrayList();
            m_connections = new ArrayList();
            Name = "1"; 
            ImageIndex = 1;
		}

		public Diagram(object parent)
		{
            ConditionalAddress = 0;
            ConditionalMask = 0;
            Cycles = 0;
			m_textcells = new ArrayList();
            m_blocks = new ArrayList();
            m_connections = new ArrayList();
            Name = "1";
            ImageIndex = 1;
			Parent = parent;
		}

		/// <summary>
		/// Counts up from 1 and returns the first ID that no pin of any block holds, so pins with
		/// IDs 1, 2 and 4 give 3. Every candidate rescans all pins. The ApplicationException is
		/// reached only when every value below int.MaxValue is taken.
		/// </summary>
		internal int GetNewPinID()
		{
			bool idused;
			for(int id=1; id < int.MaxValue; id++)
			{
                idused = false;
				foreach (Block block in Blocks)
				{
					foreach(Pin pin in block.Pins)
					{
						if (pin.ID == id)
						{
							idused = true;
							break;
						}
					}
				}
				if ((!idused)) return id;
			}
			throw new ApplicationException("Contatore ID fuori range");
		}

        public void Save(string filename)
        {
            // FileMode.Create replaces any existing file of that name.
            FileStream fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
            new BinarySerializer().Serialize(fs, this);
            fs.Close();
        }

        public void SortGridX()
        {
            Blocks.Sort(new  BlockComparerX());
        }

		/// <summary>
		/// Reorders Blocks into four groups: blocks with exactly one pin that is an output, then
		/// the blocks GetSequenceBlocks gathers from those pins, then blocks reached by neither,
		/// then blocks with exactly one pin that is an input.
		/// </summary>
		public void Sort()
		{
			Block block;
			ArrayList result = new ArrayList();
			ArrayList tmp = new ArrayList();
			ArrayList residualL = new ArrayList();
			ArrayList residualR = new ArrayList();

			// ArrayList.Sort with no comparer relies on Block's own comparison, and the sorted
			// order is the order in which the single-pin groups and the leftover blocks are
			// collected.
			Blocks.Sort();

			result = (ArrayList)Blocks.Clone();
			// Salva a sinistra i blocchi che hanno un singolo pin di output
			for (int i=0; i < result.Count; )
			{
				// i advances only when nothing was removed, because RemoveAt shifts the next block
				// into slot i.
				block = (Block)result[i];
				if (block.Pins.Count == 1 && ((Pin)block.Pins[0]).Output == true)
				{
					result.RemoveAt(i); 
					residualL.Add(block);
				}
				else
					if (block.Pins.Count == 1 && ((Pin)block.Pins[0]).Output == false)
				{
					result.RemoveAt(i); 
				 	residualR.Add(block);
				}
				else
					i++;
			}
			// From here only residualL and residualR carry over, and result is rebuilt from them.
			result.Clear();

			// Salva a sinistra i blocchi rimanenti 
			foreach (Block leftBlock in residualL)
			{
				result.Add(leftBlock);
				((Pin)leftBlock.Pins[0]).GetSequenceBlocks(ref tmp);
			}
			// tmp is shared by all source pins. Its blocks are appended in tmp's order, except
			// single-input blocks, which are held back for the end.
			foreach (Block nextBlock in tmp) 
				if (!residualR.Contains(nextBlock))
					result.Add(nextBlock);
			// length marks where the single-input blocks begin. Each leftover block is inserted
			// there and length moves past it, so leftovers keep their sorted order and stay ahead
			// of those blocks.
			int length = result.Count;
			foreach (Block rightBlock in residualR) 
				if (!result.Contains(rightBlock))
					result.Add(rightBlock);


			foreach (Block otherBlock in Blocks)
				if (!result.Contains(otherBlock)) 
				{
					result.Insert(length, otherBlock);
					length++;
				}

			// Clear empties the old list object itself, so any other holder of it, such as a
			// LibDiagram made by Create, sees it emptied before Blocks points at the new copy.
			Blocks.Clear();
			Blocks = (ArrayList)result.Clone();
		}

        public static Diagram Load(string filename)
        {
            FileStream fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
			Diagram diagram = (Diagram)new BinarySerializer().Deserialize(fs);
			fs.Close();
            return diagram;
        }


		/// <summary>
		/// Same search as GetNewPinID, run over Connections: connections with IDs 2 and 3 give 1.
		/// </summary>
		internal int GetNewConnectionID()
		{
			bool idused;
			for(int id=1; id < int.MaxValue; id++)
			{
				idused = false;
				foreach (Connection conn in Connections)
					if (conn.ID == id)
					{
						idused = true;
						break;
					}
				if ((!idused)) return id;
			}
			throw new ApplicationException("Contatore ID fuori range");
		}

        /// <summary>
        /// Makes a deep copy through a serializer round trip in memory. Position is set back to 0
        /// so that Deserialize reads from the start of what Serialize has just written.
        /// </summary>
        public Diagram Clone()
        {
            MemoryStream ms = new MemoryStream();
            BinarySerializer bf = new BinarySerializer();
            bf.Serialize(ms, this);
            ms.Position = 0;
            Diagram d = (Diagram)bf.Deserialize(ms);
            ms.Close();
            return d;
        }

		/// <summary>
		/// After each connection's own CheckConnetions, pulls the first wire point onto the start
		/// pin's PinLocation and the last wire point onto the end pin's. Each insert call is given
		/// the pin location twice, and then Optimize, Orthogonalize and Optimize run again. When
		/// the last point already matches, continue moves straight on to the next connection.
		/// </summary>
		public void CheckConnection()
		{
			foreach(Connection conn in m_connections)
			{
				conn.CheckConnetions();
				if (conn.StartPin != null)
				{
					if (conn.StartPin.PinLocation.X != conn.Wire[0].X || conn.StartPin.PinLocation.Y != conn.Wire[0].Y)// al'inizio
					{
						conn.InsertPointToArrayIndex(conn.StartPin.PinLocation.X, conn.StartPin.PinLocation.Y, 0);
						conn.InsertPointToArrayIndex(conn.StartPin.PinLocation.X, conn.StartPin.PinLocation.Y, 0);
						conn.Optimize();
						conn.Orthogonalize(); conn.Optimize();
						Console.WriteLine("Errore all'inizio");
					}

				}
				if (conn.EndPin != null)
				{
					if (conn.EndPin.PinLocation.X == conn.Wire[conn.Wire.Length-1].X &&
						conn.EndPin.PinLocation.Y == conn.Wire[conn.Wire.Length-1].Y)
						continue;
					conn.InsertPointToArray(conn.EndPin.PinLocation.X, conn.EndPin.PinLocation.Y, conn.Wire.Length-1);
					conn.InsertPointToArray(conn.EndPin.PinLocation.X, conn.EndPin.PinLocation.Y, conn.Wire.Length-1);
					conn.Optimize();
					conn.Orthogonalize(); conn.Optimize();
					Console.WriteLine("Errore alla fine");
				}
			}
		}

		/// <summary>
		/// Every block is finished before any connection, and each sub-diagram is completed before
		/// its owning block's AfterDeserialize runs.
		/// </summary>
		public void CompleteDeserialize()
		{
			foreach (Block block in Blocks)
			{
				block.Diagram = this;
				block.LinkPins();
				if (block.SubDiagram != null)
					block.SubDiagram.CompleteDeserialize();
				block.AfterDeserialize();
			}
			foreach (Connection conn in Connections)
				conn.CompleteDeserialize(this);
		}

		/// <summary>
		/// The pins list is shallow-cloned, so the block gets a list of its own but shares the Pin
		/// objects with the caller. ImageResource is set only when a name is passed.
		/// </summary>
		public void AddBlock(string name, Drawable.BlockShapes blockshape, Point location, ArrayList pins, string imageresource, int datalen, bool drawpinsname)
		{
			Block block = new Block();
            block.Name = name;
			block.Pins = (ArrayList)pins.Clone();
			block.BlockShape = blockshape;
			block.Location = location;
			block.DrawPinsName = drawpinsname;
            if (imageresource != null)
                block.ImageResource = imageresource;
			AddBlock(block);
		}

        /// <summary>
        /// Diagram is set before LinkPins runs, the same order CompleteDeserialize uses.
        /// </summary>
        public void AddBlock(Block block)
        {
            block.Diagram = this;
            Blocks.Add(block);
            block.LinkPins();
        }

		public void AddTextCell(TextCell textcell)
		{
			TextCells.Add(textcell);
		}
	}

	[FileVersion("CFG_V01")]
	public class LibBlockDiagram : Diagram
	{
        [BinSerializable(300)]
        public string Help;
        [BinSerializable(301)]
        public string ReservedString;
        [BinSerializable(302)]
        public int ReservedInt;
        [BinSerializable(303)]
        public bool ReservedBool;

        public LibBlockDiagram() : base()
		{
            Help = "";
            ReservedString = "";
            ReservedInt = 0;
            ReservedBool = false;
	    }

        public LibBlockDiagram(object parent)	: base(parent)
		{
            Help = "";
            ReservedString = "";
            ReservedInt = 0;
            ReservedBool = false;
		}
	}


	[FileVersion("CFG_V01")]
	public class LibDiagram : Diagram
	{
        [BinSerializable(100)]
        public ArrayList ExportVariables;
        [BinSerializable(101)]
        public ArrayList ExportStructures;


        /// <summary>
        /// No constructor here takes a parent, so Parent stays null.
        /// </summary>
        public LibDiagram()
            : base()
		{
            ExportVariables = new ArrayList();
            ExportStructures = new ArrayList();
	    }

        /// <summary>
        /// The three lists are assigned, not copied, so both diagrams share the same Blocks,
        /// Connections and TextCells. Parent and Index are left unset, and ExportVariables and
        /// ExportStructures start empty.
        /// </summary>
        public static LibDiagram Create(Diagram d)
        {
            LibDiagram lb = new LibDiagram();
            lb.Blocks = d.Blocks;
            lb.Connections = d.Connections;
            lb.TextCells = d.TextCells;
            lb.ImageIndex = d.ImageIndex;
            lb.Name = d.Name;
            lb.ConditionalAddress = d.ConditionalAddress;
            lb.ConditionalMask = d.ConditionalMask;
            lb.Cycles = d.Cycles;
            lb.Print = d.Print;
            return lb;
        }
	}
}
