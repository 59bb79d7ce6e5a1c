using System.Drawing.Design;
using System.Collections.Generic;
using SelriVo.Serialization;

namespace PLCSketch
{
    #region AreasConfiguration
    [XMLSerializableClass()]
    public class AreasConfiguration
    {
        /// <summary>
        /// List of Areas
        /// </summary>
        [XMLSerialize()]
        [XMLArrayElement(typeof(Area))]
        public List<Area> Areas;

        /// <summary>
        /// Saves an AreaConfiguration file
        /// </summary>
        /// <param name="areas">AreasConfiguration</param>
        /// <param name="filename">Output file path</param>
        public static void Save(AreasConfiguration areas, string filename)
        {
            // Writes through the same XMLSerializer that Load reads with, so only members marked
            // XMLSerialize are kept.
            XMLSerializer<AreasConfiguration>.Serialize(areas, filename);
        }

        /// <summary>
        /// Loads an AreasConfiguration file
        /// </summary>
        /// <param name="filename">Input file path</param>
        /// <returns>AreasConfiguration</returns>
        public static AreasConfiguration Load(string filename)
        {
            return XMLSerializer<AreasConfiguration>.Deserialize(filename);
        }

        /// <summary>
        /// Default constructor
        /// </summary>
        public AreasConfiguration()
        {
            // A new configuration starts with an empty list, so GetAreasList on it gives an empty
            // list.
            Areas = new List<Area>();
        }

        internal List<string> GetAreasList()
        {
            List<string> areaslist = new List<string>();
            // Names come out in list order, with duplicates and empty names kept as they are.
            foreach (Area area in this.Areas)
                areaslist.Add(area.Name);
            return areaslist;
        }

    }
    #endregion
    #region Area

    [XMLSerializableClass()]
    public class Area
    {
        /// <summary>
        /// Name
        /// </summary>
        [XMLSerialize()]
        public string Name;

        /// <summary>
        /// Default constructor
        /// </summary>
        public Area()
        {
            // Name starts empty rather than null. Area(string) runs this first and then overwrites
            // it, even with null.
            this.Name = "";
        }

        /// <summary>
        /// Creates an area with the given name
        /// </summary>
        public Area(string name):this()
        {
            this.Name = name;
        }

        /// <summary>
        /// Clones the current area
        /// </summary>
        /// <returns>The cloned Area</returns>
        public Area Clone()
        {
            // The copy is made by a round trip through XMLSerializer, so only serialized members
            // carry over.
            return XMLSerializer<Area>.Clone(this);
        }


        public override string ToString()
        {
            // Returns the area name as it is, which may be empty.
            return Name;
        }
    }
    #endregion
}
