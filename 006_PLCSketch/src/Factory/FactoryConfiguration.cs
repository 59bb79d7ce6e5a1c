/*
 * Persists a factory configuration, a list of Product objects, as XML through XmlSerializer. Load
 * opens the file read-only and deserializes it, while Save creates or overwrites the file and
 * serializes the given instance. Each method closes its stream in a finally block, so the file
 * handle is released whether the call succeeds or throws.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace PLCSketch.Factory
{
    public class FactoryConfiguration
    {
        /// <summary>
        /// XmlSerializer needs this public parameterless constructor, and it starts Products as an
        /// empty list so callers can add to it without a null check.
        /// </summary>
        public FactoryConfiguration()
        {
            this.Products = new List<Product>();
        }

        public List<Product> Products { get; set; }

        public static FactoryConfiguration Load(string filename)
        {
            FileStream fs = null;
            try
            {

                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);
                XmlSerializer xs = new XmlSerializer(typeof(FactoryConfiguration));
                return xs.Deserialize(fs) as FactoryConfiguration;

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

        public static void Save(string filename, FactoryConfiguration configurationtosave)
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
