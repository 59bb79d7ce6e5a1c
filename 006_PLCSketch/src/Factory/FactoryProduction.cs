/*
 * Persists the production record, meaning the last serial number and the list of Fabbricato
 * entries, as XML through XmlSerializer. Unlike a plain loader, Load treats a missing file as
 * normal: it writes a new empty file and returns an empty record, so the first run creates its own
 * store.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace PLCSketch.Factory
{
    public class FactoryProduction
    {
        /// <summary>
        /// Serialized as an attribute on the root element rather than as a child element.
        /// </summary>
        [XmlAttribute()]
        public ulong LastSN { get; set; }
        public List<Fabbricato> Fabbricati { get; set; }

        public FactoryProduction()
        {
            this.Fabbricati = new List<Fabbricato>();
        } 


        public static FactoryProduction Load(string filename)
        {
            FileStream fs = null;
            try
            {

                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer xs = new XmlSerializer(typeof(FactoryProduction));
                return xs.Deserialize(fs) as FactoryProduction;
            }
            catch (FileNotFoundException)
            {
                // The returned object and the saved one are separate empty instances, so changes
                // to retData reach disk only through a later Save.
                FactoryProduction retData = new FactoryProduction();
                Save(filename, new FactoryProduction());
                return retData;
            }
            catch (Exception ex)
            {
                throw (ex);
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        public static void Save(string filename, FactoryProduction configurationtosave)
        {
            FileStream fs = null;
            try
            {

                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);
                XmlSerializer xs = new XmlSerializer(configurationtosave.GetType());
                xs.Serialize(fs, configurationtosave);

            }
            catch (Exception ex)
            {
                throw (ex);
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }


    }
}
