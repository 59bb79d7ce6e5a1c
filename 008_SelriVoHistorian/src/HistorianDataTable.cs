/*
 * Configures one historian table: its enable flags, database connection settings, sampling and
 * backup intervals, the read tasks that feed it, and its list of metacolumns. Each metacolumn
 * expands into one or more physical columns. The methods here address those columns through a
 * single flat index that runs through the metacolumns in list order. InitColumns must run after
 * deserialization so every metacolumn can reach this table as Parent.
 */
namespace SelriVo.Historian
{
    using System.Collections.Generic;
    using System.Xml.Serialization;
        
    public class HistorianDataTable
    {
        public bool HistorianDBEnabled { get; set; }
        public bool HistorianFBEnabled { get; set; }
        public bool OnlyOpenDatabase { get; set; }
        #region Filebank configuration
        public string Name { get; set; }
        public string Description { get; set; }
        public HistorianComunicationTask ComunicationTask;

        // Database
        public string DBName { get; set; }
        public string DBUsername { get; set; }
        public string DBPassword { get; set; }
        public bool DBIntegratedSecurity { get; set; }
        public string DBTableName { get; set; }
        public string DBCatalog { get; set; }
        public string DBType { get; set; }
        #endregion

        // Entità prese in dalla tabella di configurazione
        #region Globali

        public bool UseOnlyOPCQuality { get; set; }
        public string ServiceEndPoint { get; set; }
        public int MaxSamples { get; set; }
        public int CacheSamples { get; set; }
        public int SampleAvgTime { get; set; }
        public int SampleTime { get; set; }

        public string DBBackupPath { get; set; }
        public int DBBackupDaysTime { get; set; }
        public bool DBBackupEnabled { get; set; }
        #endregion

        #region Colonne
        /// <summary>
        /// The element name picks the metacolumn subclass: MetaColumn, SingleValueColumn,
        /// MinMaxAvgColumn or EnergyCounterColumn.
        /// </summary>
        [XmlArray("Metacolumns"), XmlArrayItem("MetaColumn", typeof(HistorianMC)),
        XmlArrayItem("SingleValueColumn", typeof(HistorianMCSingleValue)),
        XmlArrayItem("MinMaxAvgColumn", typeof(HistorianMCAvgMinMax)),
        XmlArrayItem("EnergyCounterColumn", typeof(HistorianMCEnergyCounter))]
        public List<HistorianMC> HistorianMetacolumns { get; set; }

        /// <summary>
        /// XmlSerializer runs this constructor first, so any setting missing from the file keeps
        /// the default assigned here.
        /// </summary>
        public HistorianDataTable()
        {
            Name = "Historian1";
            MaxSamples = 100000;
            CacheSamples = 0;
            DBBackupPath = "";
            DBBackupEnabled = false;
            DBBackupDaysTime = 30;
            // GetCoordinate divides a month's seconds by SampleAvgTime for VIRTUALMONTH; with 900,
            // a 30-day month has 2880 periods.
            SampleAvgTime = 900;
            SampleTime = 60;
            ComunicationTask = new HistorianComunicationTask();
            ComunicationTask.TaskID = "Task1";
            HistorianDBEnabled = true;
            HistorianFBEnabled = true;
            DBType = "MSSQL";
            DBName = "SELRIVO-BMS\\SQLEXPRESS";
            DBCatalog = "DBSelrivo";
            DBUsername = "dbSelrivoUser";
            DBPassword = "CHANGE_ME";
            DBTableName = "Data";
            ServiceEndPoint = "http://localhost:9004/Selrivo.Historian";
            HistorianMetacolumns = new List<HistorianMC>();
        }
        #endregion

        #region Methods

        public void InitColumns()
        {
            foreach (HistorianMC c in HistorianMetacolumns)
            {
                c.Parent = this;
            }
        }

        /// <summary>
        /// A metacolumn whose Init has not run yet contributes 0.
        /// </summary>
        public int GetTotalColumns()
        {
            int rit = 0;

            foreach (HistorianMC c in HistorianMetacolumns)
            {
                rit += c.GetTotalColumns();
            }

            return rit;
        }

        /// <summary>
        /// Walks the flat index across the metacolumns and prefixes the 1-based metacolumn
        /// position. With a single-value column (Avg, Q) followed by an avg-min-max column (Avg,
        /// Min, Max, Q), index 1 gives C1_Q, index 2 gives C2_Avg, and index 6 or any negative
        /// index gives null.
        /// </summary>
        public string GetColumnName(int index)
        {
            int ind = 0;
            int i = 0;

            foreach (HistorianMC c in HistorianMetacolumns)
            {
                for (int j = 0; j < c.GetTotalColumns(); j++)
                {
                    if (index == ind)
                    {
                        return "C" + (i + 1).ToString() + "_" + c.GetColumnName(j);
                    }
                    ind++;
                }
                i++;
            }

            return null;
        }

        /// <summary>
        /// Uses the same flat indexing as GetColumnName but returns the metacolumn's own
        /// description unprefixed, or null past the last column.
        /// </summary>
        public string GetColumnDescription(int index)
        {
            int ind = 0;
            int i = 0;

            foreach (HistorianMC c in HistorianMetacolumns)
            {
                for (int j = 0; j < c.GetTotalColumns(); j++)
                {
                    if (index == ind)
                    {
                        return c.GetColumnDescription(j);
                    }
                    ind++;
                }
                i++;
            }

            return null;
        }

        #endregion
    }
}
