/*
 * Describes the historian's XML configuration and reads, writes or seeds it.
 * HistorianConfiguration holds the service endpoint, the data tables and the channel list, and
 * each table owns a HistorianComunicationTask with its read-task strings. Load deserializes the
 * file and then calls InitColumns on every table so each metacolumn gets its Parent back, because
 * that link is not serialized. LoadOrCreate falls back to CreateTestConfiguration only when the
 * file is missing, and it writes that sample to the same path so the next run loads it.
 */
namespace SelriVo.Historian {
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using System.Xml.Serialization;
    using System.IO;
    using SelriVo.IO.Drivers;

    public class HistorianComunicationTask
    {
        /// <summary>
        /// Excluded from XML, so its value comes only from code; HistorianDataTable sets it in its
        /// constructor.
        /// </summary>
        [XmlIgnore]
        public string TaskID;
        [XmlArray("Tasks"), XmlArrayItem("Task", typeof(HistorianTask))]
        public List<HistorianTask> Tasks { get; set; }

        public HistorianComunicationTask()
        {
            Tasks = new List<HistorianTask>();
        }
    }

    public class HistorianTask
    {
        public string Description { get; set; }
        public string TaskRead { get; set; }
        public HistorianTask()
        {
            Description = "";
            TaskRead = "";
        }
    }

    public class HistorianConfiguration
    {
        public string ListenServiceEndPoint { get; set; }

        [XmlArray("Historians"), XmlArrayItem("Table", typeof(HistorianDataTable))]
        public List<HistorianDataTable> HistorianDataTables { get; set; }

        /// <summary>
        /// The element name chooses the concrete type: Serial items become
        /// SerialChannelConfiguration and TCP items become TCPChannelConfiguration. These are the
        /// only two channel element names mapped here.
        /// </summary>
        [XmlArray("Channels"),
        XmlArrayItem("Serial", typeof(SerialChannelConfiguration)),
        XmlArrayItem("TCP", typeof(TCPChannelConfiguration))
        ]
        public List<ChannelConfiguration> Channels { get; set; }

        public HistorianConfiguration()
        {
            ListenServiceEndPoint = "http://localhost:9004/Selrivo.Historian";
            HistorianDataTables = new List<HistorianDataTable>();
            Channels = new List<ChannelConfiguration>();
        }

        /// <summary>
        /// Returns sample test configuration
        /// </summary>
        /// <returns></returns>
        public static HistorianConfiguration CreateTestConfiguration()
        {
            // The collection initializers call Add on the lists the constructor already created,
            // so the sample ends with exactly one table and one TCP channel.
            HistorianConfiguration c = new HistorianConfiguration()
            {
                HistorianDataTables = { 
                    new HistorianDataTable()},
                Channels = { new TCPChannelConfiguration() }
            };

            c.Channels[0].Name = "CH0";
            c.Channels[0].ProtocolsParameters = "";

            (c.Channels[0] as TCPChannelConfiguration).Address = "localhost";
            (c.Channels[0] as TCPChannelConfiguration).Port = 502;
            (c.Channels[0] as TCPChannelConfiguration).IDMatchResponse = "";

            // Two read tasks are added to the table's communication task; their strings are stored
            // as given and are interpreted elsewhere.
            c.HistorianDataTables[0].ComunicationTask.Tasks.Add(new HistorianTask()
            {
                TaskRead = "CH0,MODBUS_TCP,1,100,50"
            }
            );

            c.HistorianDataTables[0].ComunicationTask.Tasks.Add(new HistorianTask()
            {
                TaskRead = "CH0,MODBUS_TCP,2,100,50"
            }
            );

            // Indexes [0] and [1] follow the order in which the columns are added. After Init
            // parses these strings, the formula Me/100 turns a raw 2345 read at task 0, start 1,
            // into 23.45.
            c.HistorianDataTables[0].HistorianMetacolumns.Add(new HistorianMCSingleValue());
            c.HistorianDataTables[0].HistorianMetacolumns[0].VCoordinates = "READTASK,0,1,INT16";
            c.HistorianDataTables[0].HistorianMetacolumns[0].Formula = "Me/100";


            c.HistorianDataTables[0].HistorianMetacolumns.Add(new HistorianMCAvgMinMax());
            c.HistorianDataTables[0].HistorianMetacolumns[1].VCoordinates = "READTASK,0,1,UINT16";
            c.HistorianDataTables[0].HistorianMetacolumns[1].Formula = "Me/100";

            return c;
        }
        
        /// <summary>
        /// Load the configuration from xml file
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static HistorianConfiguration Load(string filename)
        {
            FileStream fs = null;
            HistorianConfiguration result = null;
            try
            {
                // The file is opened read-only, and a missing file raises FileNotFoundException,
                // which LoadOrCreate depends on.
                fs = new FileStream(filename, FileMode.Open, FileAccess.Read);

                XmlSerializer xml = new XmlSerializer(typeof(HistorianConfiguration));
                XmlReaderSettings settings = new XmlReaderSettings();
                // DTDs are skipped and no resolver is set, so the reader fetches no external
                // entities while parsing.
                settings.DtdProcessing = DtdProcessing.Ignore;
                settings.XmlResolver = null;
                result = (HistorianConfiguration)xml.Deserialize(XmlReader.Create(fs, settings));

                // Parent is marked XmlIgnore, so it has to be restored here; metacolumn Init reads
                // Parent.SampleAvgTime when it parses a VIRTUALMONTH coordinate.
                foreach (HistorianDataTable t in result.HistorianDataTables)
                {
                    t.InitColumns();
                   
                }

                return result;
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Load the configuration from xml file, creating a sample configuration and saving it if the file does not exist
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static HistorianConfiguration LoadOrCreate(string filename)
        {
            HistorianConfiguration result;

            try
            {
                result = HistorianConfiguration.Load(filename);
            }
            catch (FileNotFoundException)
            {
                result = CreateTestConfiguration();
                // Mirrors Load by giving each metacolumn its Parent before the sample is saved and
                // returned.
                foreach (HistorianDataTable t in result.HistorianDataTables)
                    t.InitColumns();
                // Creates or overwrites the file at filename with the sample; an error here
                // propagates, and no configuration is returned.
                Save(filename, result);
            }

            return result;
        }

        /// <summary>
        /// Save the configuration to xml file
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="config"></param>
        public static void Save(string filename, HistorianConfiguration config)
        {
            FileStream fs = null;

            try
            {
                // FileMode.Create replaces whatever the file held before.
                fs = new FileStream(filename, FileMode.Create, FileAccess.Write);

                XmlSerializer xml = new XmlSerializer(config.GetType());

                xml.Serialize(fs, config);
            }
            catch (Exception e)
            {
                throw e;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }
    }
}
