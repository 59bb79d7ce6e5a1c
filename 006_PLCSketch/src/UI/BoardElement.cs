using System;

namespace PLCSketch.UI
{
    /// <summary>
    /// One entry of a PLC composer's board library: the board class to create (full name, for
    /// Activator) and how it is listed. Mask tells which slot kinds list it (FillLib); an entry
    /// that sets none is a local board.
    /// </summary>
    public class BoardElement
    {
        [Flags]
        public enum Masks { NONE = 0, LOCAL = 1, COUPLER_IO = 2, COUPLER_EX = 4 }

        public string Name;
        public string Description;
        public string Class;
        public bool Remote;
        public Board.GroupTypes GroupType;
        public Masks Mask = Masks.LOCAL;
    }
}
