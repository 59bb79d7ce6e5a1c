/*
 * Keeps a list of channel slots, each a namespace and channel name pair, and stores the whole list
 * as an XML file with the framework's XmlSerializer. Save writes it out and Load reads it back as
 * a new ChannelSlots, which the serializer fills through the public Slots property after calling
 * the parameterless constructor.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

namespace SelriVo.Serialization{
	public class ChannelSlots {

        #region public properties

        public List<ChannelSlot> Slots{get;set;}

		#endregion

        #region Constructors

        public ChannelSlots() {

            // Starting with an empty list means a new object, or a file with no slots, gives an
            // empty Slots rather than null.
            Slots = new List<ChannelSlot>();
        }

        #endregion

        #region Init from file

        /// <summary>
        /// FileMode.Open only opens an existing file, so a missing file throws; the stream is
        /// closed in finally whether reading succeeds or fails.
        /// </summary>
        public static ChannelSlots Load(String filename) {
            FileStream fsIn = null;
            try {
				
                fsIn = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer formatter = new XmlSerializer(typeof(ChannelSlots));
                return formatter.Deserialize(fsIn) as ChannelSlots;
            } catch (Exception ex) {
                throw ex;
            } finally {
                if (fsIn != null) {
                    fsIn.Close();
                }
            }
        }

        #endregion

        #region Save to File

        /// <summary>
        /// FileMode.Create replaces any earlier file, and the serializer is built from the runtime
        /// type of configuration, so a null configuration throws after the file has already been
        /// created or emptied.
        /// </summary>
        public static void Save(ChannelSlots configuration, String filename)
        {
            FileStream fsIn = null;
            try {
                fsIn = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer formatter = new XmlSerializer(configuration.GetType());
                formatter.Serialize(fsIn, configuration);
            }
            catch (Exception ex){
                throw ex;
            }
            finally
            {
                if (fsIn != null) {
                    fsIn.Close();
                }
            }
        }

        #endregion

   }

	public class ChannelSlot {

		public String Namespace {get;set;}
		public String ChannelName{get;set;}

	}
}
