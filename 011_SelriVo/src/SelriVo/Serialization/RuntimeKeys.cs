/*
 * Four random integers stored as XML, plus a check that the first two add up to a fixed total.
 * XmlSerializer calls the constructor during Load and then overwrites the keys with the stored
 * values. Load and Save close the file in finally and rethrow errors.
 */
using System;
using System.IO;
using System.Xml.Serialization;


namespace SelriVo.Serialization
{
    public class RuntimeKeys
    {
        public int Key1 { get; set; } 

        public int Key2 { get; set; }
        
                
        public int Key3 { get; set; }
        
        
        public int Key4 { get; set; }
       

        public RuntimeKeys()
        {
            // The seed is DateTime.Now.Millisecond, a value from 0 to 999, so two instances
            // created at the same millisecond value get the same four keys.
            Random rnd = new Random(DateTime.Now.Millisecond);

            // Random.Next excludes its upper bound, so each key lies between 199999999 and
            // 999999998.
            Key1 = rnd.Next(199999999, 999999999);
            Key2 = rnd.Next(199999999, 999999999);
            Key3 = rnd.Next(199999999, 999999999);
            Key4 = rnd.Next(199999999, 999999999);
        }

        public bool CheckKey()
        {
            // Two keys add up to at most 1999999996, which fits in Int32, so the addition cannot
            // overflow. The result is true only for a sum of exactly 999999999, for example
            // 400000000 + 599999999.
            if ((Key2 + Key1) == 999999999)
                return true;
            else
                return false;
        }

        public static RuntimeKeys Load(string filename)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer deserializer = new XmlSerializer(typeof(RuntimeKeys));

                return deserializer.Deserialize(fs) as RuntimeKeys;

            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        public static void Save(RuntimeKeys runtimekeys, string filename)
        {
            FileStream fs = null;
            try
            {
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);

                XmlSerializer serializer = new XmlSerializer(runtimekeys.GetType());

                serializer.Serialize(fs, runtimekeys);
            }
            catch (Exception exc)
            {
                throw exc;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
            
        }
    }
}
