/*
 * Base machinery for metacolumns, which turn raw read buffers into stored historian columns. A
 * subclass Init fills parallel per-column arrays (name, description, unit, format, coordinate
 * string, formula) and then calls HistorianMC.Init, which parses each coordinate string into a
 * DataCoordinate. By convention the last column is the quality column. For each completed read
 * task, FillColumns decodes every coordinate bound to that task, accumulates good values and
 * integrity scores, and updates quality through CalcQuality. At the end of an interval, CalcColumn
 * turns the accumulators into m_values and resets them, and FillSample copies those values into a
 * SampleCache row.
 */
namespace SelriVo.Historian
{
    using System;
    using System.Xml.Serialization;
    using SelriVo.Historian.Resources;
    using SelriVo.IO.OPCNet;

    /// <summary>
    /// Holds one parsed coordinate plus its per-interval state. GetCoordinate sets the command,
    /// addressing, type, byte and word order, Formula and ConstValue. FillColumns writes the
    /// accumulators and the last-read flags, and CalcColumn reads and clears them.
    /// </summary>
    public class DataCoordinate
    {
        public string command;
        public int task;
        public int start;
        public int bit;
        public OPCNetTypeCode type;
        public string Formula;
        public double ConstValue;
        public double AverageTotal;
        public double AverageSamples;
        public double LastValueGood;
        public bool reversewords;
        public bool reversebytes;
        public bool IsValid;
        /// <summary>
        /// Defaults to false, so a read coordinate that has never been filled makes CalcColumn
        /// treat quality as bad.
        /// </summary>
        public bool LastReadQualityIsGood;
    }
    /// <summary>
    /// Entità base rappresentante un dominio letto dai task
    /// </summary>
    public class HistorianMC
    {
        //Coordinate da Leggere
        #region Members
        protected DataCoordinate m_QCoordinates;
        protected DataCoordinate m_VCoordinates;
        /// <summary>
        /// Parallel arrays indexed by column; a subclass allocates all of them with the same length
        /// in Init.
        /// </summary>
        protected string[] m_columnsName;
        protected string[] m_columnsDescription;
        protected string[] m_columnsUM;
        protected double[] m_values;
        protected DataCoordinate[] m_coordinates;
        protected string[] m_scoordinates;
        protected string[] m_formulas;
        protected string[] m_columnsFormat;
        /// <summary>
        /// Expression evaluator; its variable Me holds the raw decoded value while a coordinate's
        /// Formula is evaluated.
        /// </summary>
        protected OPCNetParser m_parser;
        #endregion

        #region Extern Config
        /// <summary>
        /// Not serialized; HistorianDataTable.InitColumns sets it, and a VIRTUALMONTH coordinate
        /// needs it during Init.
        /// </summary>
        [XmlIgnore]
        public HistorianDataTable Parent;
        public string Description { get; set; }
        public string UM { get; set; }
        public string Formula { get; set; }
        public string Format { get; set; }
        public string QCoordinates { get; set; }
        public string VCoordinates { get; set; }
        #endregion

        #region Constructors
        public HistorianMC()
        {
            m_parser = new OPCNetParser();
            m_parser.AddVariable("Me", 0.0);
            Description = "";
            Format = "0.0";
            m_classDescription = SelriVo.Historian.Resources.Strings.STRING_NAMESIMPLEMC;
        }
        #endregion

        #region Methods

        protected string m_classDescription;
        public string GetClassDescription()
        {
            return m_classDescription;
        }

        public int GetTotalColumns()
        {
            if (m_columnsName != null)
            {
                return m_columnsName.Length;
            }

            return 0;
        }

        public string GetColumnName(int index)
        {
            if (m_columnsName != null)
            {
                if (index < m_columnsName.Length)
                {
                    return m_columnsName[index];
                }
            }

            return null;
        }

        public string GetColumnDescription(int index)
        {
            if (m_columnsDescription != null)
            {
                if (index < m_columnsDescription.Length)
                {
                    return m_columnsDescription[index];
                }
            }
            return "";
        }


        /// <summary>
        /// GetColumnUM and GetColumnFormat return the metacolumn-wide UM or Format while the arrays
        /// are still null before Init; after Init the index must lie within the column count.
        /// </summary>
        public string GetColumnUM(int index)
        {
            if (m_columnsUM == null)
            {
                return UM;
            }

            return m_columnsUM[index];
        }

        public string GetColumnFormat(int index)
        {
            if (m_columnsFormat == null)
            {
                return Format;
            }

            return m_columnsFormat[index];
        }

        /// <summary>
        /// Inizializzazione con formule predefinite
        /// </summary>
        public virtual void Init()
        {
            // Requires m_scoordinates and m_formulas to be allocated and filled by a subclass
            // first; a null coordinate string yields a null coordinate.
            int i = 0;
            foreach (string s in m_scoordinates)
            {
                m_coordinates[i] = GetCoordinate(s, m_formulas[i]);
                i++;
            }
        }

        /// <summary>
        /// Splits sc on commas and uppercases the first field as the command. The recognized forms
        /// are READTASK,task,start,type; READTASKBIT,task,start,bit with bit 0 to 7;
        /// CONSTVAL,value; RANDOMVAL,min,max; and VIRTUALMONTH followed by twelve monthly values. A
        /// null sc gives null. An unknown command, the empty string included, gives a coordinate
        /// with only command set and IsValid false.
        /// </summary>
        protected DataCoordinate GetCoordinate(string sc, string formula)
        {
            DataCoordinate coor = null;

            if (sc != null)
            {
                coor = new DataCoordinate();

                int task, jump, bit;
                string[] ssplit = null;

                if (sc != null)
                {
                    ssplit = sc.Split(",".ToCharArray());
                }
                #region Comandi Validi
                coor.command = ssplit[0].ToUpper();

                bool bvalid, breversebytes, breversewords;


                if (ssplit[0].ToUpper() == "READTASK")
                {
                    // HistorianLibrary.TryParse checks the task against 0 to 100 and the start
                    // against 0 to 247. For READTASK,0,1,INT16 this yields task 0, start 1, and
                    // the type, byte order and word order that GetNetType derives from INT16.
                    if (ssplit != null && ssplit.Length == 4 && HistorianLibrary.TryParse(ssplit[1], 0, 100, out task) && HistorianLibrary.TryParse(ssplit[2], 0, 247, out jump))
                    {

                        coor.type = HistorianLibrary.GetNetType(ssplit[3], out bvalid, out breversebytes, out breversewords);
                        coor.start = jump;
                        coor.task = task;
                        coor.reversebytes = breversebytes;
                        coor.reversewords = breversewords;
                        coor.Formula = formula;
                        coor.IsValid = bvalid;

                    }
                    else
                    {
                        coor.IsValid = false;
                    }
                }
                if (ssplit[0].ToUpper() == "READTASKBIT")
                {
                    if (ssplit != null && ssplit.Length == 4 && HistorianLibrary.TryParse(ssplit[1], 0, 100, out task) && 
                        HistorianLibrary.TryParse(ssplit[2], 0, 247, out jump) && HistorianLibrary.TryParse(ssplit[3], 0, 7, out bit))
                    {
                        coor.start = jump;
                        coor.bit = bit;
                        coor.task = task;
                        coor.IsValid = true;
                    }
                    else
                    {
                        coor.IsValid = false;
                    }
                }
                double cval;
                if (ssplit[0].ToUpper() == "CONSTVAL")
                {
                    if (ssplit != null && ssplit.Length == 2 && double.TryParse(ssplit[1], System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out cval))
                    {
                        coor.task = -1;
                        coor.ConstValue = cval;
                        coor.IsValid = true;

                    }
                    else
                    {
                        coor.IsValid = false;
                    }
                }
                double valmin, valmax;
                if (ssplit[0].ToUpper() == "RANDOMVAL")
                {
                    if (ssplit != null && ssplit.Length == 3 && double.TryParse(ssplit[1], System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out valmin) &&
                        double.TryParse(ssplit[2], System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out valmax))
                    {
                        coor.task = -1;
                        // The random value is drawn once here, so it stays fixed until Init runs
                        // again; min 10 and max 20 with a draw of 0.3 give 13.
                        coor.ConstValue = valmin + (rnd.NextDouble() * (valmax - valmin));
                        coor.IsValid = true;
                    }
                    else
                    {
                        coor.IsValid = false;

                    }
                }


                if (ssplit[0].ToUpper() == "VIRTUALMONTH")
                {
                    double monthtimperc;
                    DateTime now = DateTime.Now;

                    if (ssplit != null && ssplit.Length == 13)
                    {
                        // The current month number (1 to 12) picks the field, and the value is
                        // spread over the month's SampleAvgTime periods. For example, a 30-day
                        // month with SampleAvgTime 900 has 2592000/900 = 2880 periods, so 288
                        // becomes 0.1 per period. The division is done in integers before
                        // conversion, and the result stays fixed from Init on. An unparsable field
                        // still yields a valid 0.
                        if (double.TryParse(ssplit[now.Month], System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out monthtimperc))
                        {
                            double monthavgsamples = ((DateTime.DaysInMonth(now.Year, now.Month) * 24 * 60 * 60) / Parent.SampleAvgTime);
                            coor.task = -1;
                            coor.ConstValue = monthtimperc / monthavgsamples;
                            coor.IsValid = true;
                        }
                        else
                        {
                            coor.task = -1;
                            coor.ConstValue = 0;
                            coor.IsValid = true;

                        }
                    }
                }
                #endregion
            }

            return coor;
        }

        /// <summary>
        /// Only READTASK and READTASKBIT coordinates bound to taskn take part, the quality
        /// coordinate included. Each one adds an integrity score of 100 for a valid read or 0
        /// otherwise, so two coordinates on one task add two scores per read. Values are
        /// accumulated only when the read was valid and decoding succeeded.
        /// </summary>
        internal virtual void FillColumns(int taskn, bool valid, byte[] buffer)
        {
            double val;
            for (int i = 0; i < m_coordinates.Length; i++)
            {
                DataCoordinate c = m_coordinates[i];


                if (c != null)
                {
                    if (c != null)
                    {
                        if (c.command == "READTASK" || c.command == "READTASKBIT")
                        {
                            if (c.task >= 0 && c.task == taskn)
                            {
                                m_integritysamples++;
                                m_integritytotal += (valid) ? 100 : 0;
                                if (valid && GetValue(c, buffer, out val))
                                {
                                    c.AverageSamples++;
                                    c.AverageTotal += val;
                                    c.LastValueGood = val;
                                }
                                c.LastReadQualityIsGood = valid;
                            }
                        }
                    }
                }
            }
            CalcQuality(taskn, valid, buffer);
        }

        /// <summary>
        /// Sum and count of integrity scores since the last CalcColumn. They feed the quality
        /// column when it has no READTASK, READTASKBIT, CONSTVAL or empty coordinate.
        /// </summary>
        protected double m_integritytotal = 0;
        protected int m_integritysamples = 0;

        /// <summary>
        /// Every column except the last gets either a constant's value or the mean of the good
        /// reads since the previous call, and 0 when there were none; reads of 20, 22 and 27 give
        /// 23. Constants never affect quality.
        /// </summary>
        internal virtual void CalcColumn()
        {
            DataCoordinate c;
            bool bqualityvalid = true;
            for (int i = 0; i < m_coordinates.Length - 1; i++)
            {
                c = m_coordinates[i];

                if (c != null)
                {
                    if (c.command == "CONSTVAL" || c.command == "VIRTUALMONTH" || c.command == "RANDOMVAL")
                    {

                        double val;
                        if (GetValue(c, null, out val))
                        {
                            m_values[i] = val;
                            c.LastValueGood = val;
                        }
                        else
                        {
                            m_values[i] = 0;
                        }
                    }
                    else
                    {
                        if (!c.LastReadQualityIsGood)
                        {
                            bqualityvalid = false;
                        }
                        if (c.AverageSamples > 0.0)
                        {
                            m_values[i] = c.AverageTotal / c.AverageSamples;
                        }
                        else
                        {
                            m_values[i] = 0;
                        }
                    }
                }
            }

            // The last column is quality, resolved by its coordinate. CONSTVAL gives the constant
            // and an empty coordinate string gives 100, each only while every value coordinate's
            // last read was good, and 0 otherwise. With no coordinate, or with another unhandled
            // command, it is the mean integrity score: three good reads and one bad give 300/4 =
            // 75, and no reads at all give 100.
            c = m_coordinates[m_coordinates.Length - 1];
            if (c != null && c.command != null && c.command == "CONSTVAL")
            {
                if (bqualityvalid)
                {
                    double val;
                    if (GetValue(c, null, out val))
                    {
                        m_values[m_coordinates.Length - 1] = val;
                        c.LastValueGood = val;
                    }
                }
                else
                {
                    m_values[m_coordinates.Length - 1] = 0;
                    c.LastValueGood = 0;
                }
            }
            else if (c != null && c.command == "")
            {
                if (bqualityvalid)
                {
                    m_values[m_coordinates.Length - 1] = 100;
                    c.LastValueGood = 100;
                }
                else
                {
                    m_values[m_coordinates.Length - 1] = 0;
                    c.LastValueGood = 0;
                }
            }
            else if (c != null && (c.command == "READTASK" || c.command == "READTASKBIT"))
            {
                // CalcQuality already stored the device's quality; a bad read still clears it.
                if (!bqualityvalid)
                {
                    m_values[m_coordinates.Length - 1] = 0;
                }
                m_integritytotal = 0;
            }
            else if (m_integritysamples > 0)
            {
                m_values[m_coordinates.Length - 1] = m_integritytotal / m_integritysamples;
                m_integritytotal = 0;
            }
            else
            {
                m_values[m_coordinates.Length - 1] = 100;
            }
            // Clears the accumulators of every column except the last, so the next interval starts
            // empty; a coordinate that is not read again then averages to 0.
            m_integritysamples = 0;
            for (int i = 0; i < m_coordinates.Length - 1; i++)
            {
                c = m_coordinates[i];
                if (c != null)
                {
                    c.AverageSamples = 0.0;
                    c.AverageTotal = 0.0;
                    c.LastValueGood = 0;
                }
            }
        }

        /// <summary>
        /// Copies m_values into sample.V starting at offset; V needs room for offset plus
        /// GetTotalColumns entries.
        /// </summary>
        internal void FillSample(int offset, SampleCache sample)
        {
            int tot = offset;
            for (int i = 0; i < m_values.Length; i++)
            {
                sample.V[tot++] = m_values[i];
            }
        }

        /// <summary>
        /// Writes the quality column from its own coordinate only when that coordinate belongs to
        /// taskn, the read is valid and decoding works. A bit value of 1 becomes 100, and a
        /// coordinate with IsValid false gives 0. A failed read leaves the value unchanged here.
        /// </summary>
        internal void CalcQuality(int taskn, bool valid, byte[] buffer)
        {
            DataCoordinate c = m_coordinates[m_coordinates.Length - 1];

            if (c == null)
            {
                return;
            }


            double val;
            if (c != null && valid && taskn == c.task && GetValue(c, buffer, out val))
            {
                
                if (c.IsValid)
                {
                    m_values[m_coordinates.Length - 1] = val * 100;
                }
                else
                {
                    m_values[m_coordinates.Length - 1] = 0;
                }
            }


        }
        private Random rnd = new Random(DateTime.Now.Millisecond);
        internal bool GetValue(DataCoordinate dc, byte[] buffer, out double val)
        {
            val = 0;
            // Decodes a READTASK value from start in buffer according to its type. 16-bit and
            // 32-bit integers go through Convert4Buffer, which always copies four bytes, so even a
            // 16-bit value needs start+3 inside the buffer; 16-bit types then read the first two
            // reordered bytes. Byte, Single and Double read the buffer directly with no
            // reordering, and BitConverter uses the host byte order.
            if (dc.command == "READTASK")
            {
                try
                {
                    byte[] valbuffer;
                    if (dc.type == OPCNetTypeCode.UInt16)
                    {
                        valbuffer = Convert4Buffer(buffer, dc.start, dc.reversebytes, dc.reversewords);
                        val = System.Convert.ToDouble(BitConverter.ToUInt16(valbuffer, 0), System.Globalization.NumberFormatInfo.InvariantInfo);
                    }
                    else if (dc.type == OPCNetTypeCode.Int16)
                    {
                        valbuffer = Convert4Buffer(buffer, dc.start, dc.reversebytes, dc.reversewords);
                        val = System.Convert.ToDouble(BitConverter.ToInt16(valbuffer, 0), System.Globalization.NumberFormatInfo.InvariantInfo);
                    }
                    else if (dc.type == OPCNetTypeCode.UInt32)
                    {
                        valbuffer = Convert4Buffer(buffer, dc.start, dc.reversebytes, dc.reversewords);
                        val = System.Convert.ToDouble(BitConverter.ToUInt32(valbuffer, 0), System.Globalization.NumberFormatInfo.InvariantInfo);
                    }
                    else if (dc.type == OPCNetTypeCode.Int32)
                    {
                        valbuffer = Convert4Buffer(buffer, dc.start, dc.reversebytes, dc.reversewords);
                        val = System.Convert.ToDouble(BitConverter.ToInt32(valbuffer, 0), System.Globalization.NumberFormatInfo.InvariantInfo);
                    }
                    else if (dc.type == OPCNetTypeCode.Byte)
                    {
                        val = System.Convert.ToDouble(buffer[dc.start]);
                    }
                    else if (dc.type == OPCNetTypeCode.Single)
                    {
                        val = System.Convert.ToDouble(BitConverter.ToSingle(buffer, dc.start), System.Globalization.NumberFormatInfo.InvariantInfo);
                    }
                    else if (dc.type == OPCNetTypeCode.Double)
                    {
                        val = BitConverter.ToDouble(buffer, dc.start);
                    }
                    else
                    {
                        return false;
                    }

                    // With Formula Me/100, a decoded 1500 becomes 15. Any exception, whether from
                    // indexing past the buffer or from the evaluator, makes the read count as
                    // failed.
                    if ((dc.Formula != null) && (dc.Formula != ""))
                    {
                        m_parser.SetVariableValue("Me", val);
                        val = m_parser.Evaluate(dc.Formula);
                    }


                    return true;
                }
                catch
                {
                    return false;
                }

            }
            else if (dc.command == "READTASKBIT")
            {
                try
                {
                    // Bit 2 of byte 0x05 masks with 4 and yields 1. A start beyond the buffer
                    // returns true with 0.
                    if (dc.start < buffer.Length)
                    {
                        int mask = 1 << dc.bit;
                        val = ((buffer[dc.start] & mask) == mask) ? 1 : 0;
                    }
                    return true;
                }
                catch
                {
                    return false;
                }
            }
            else if (dc.command == "CONSTVAL")
            {
                // Constant, monthly and random values were all resolved at parse time, so each of
                // them just returns ConstValue.
                val = dc.ConstValue;
                return true;
            }
            else if (dc.command == "VIRTUALMONTH")
            {
                val = dc.ConstValue;
                return true;
            }
            else if (dc.command == "RANDOMVAL")
            {
                val = dc.ConstValue;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Copies four bytes from start, then optionally swaps the bytes within each 16-bit word,
        /// and then the two words. Bytes 12 34 56 78 with both flags become 34 12 78 56 and then 78
        /// 56 34 12.
        /// </summary>
        private byte[] Convert4Buffer(byte[] buffer, int start, bool reversebytes, bool reversewords)
        {
            byte[] ret = new byte[4];
            ret[0] = buffer[start];
            ret[1] = buffer[start + 1];
            ret[2] = buffer[start + 2];
            ret[3] = buffer[start + 3];

            if (reversebytes)
            {
                byte tb = ret[0];
                ret[0] = ret[1];
                ret[1] = tb;

                tb = ret[2];
                ret[2] = ret[3];
                ret[3] = tb;

            }

            if (reversewords)
            {
                byte tb1 = ret[0];
                byte tb2 = ret[1];

                ret[0] = ret[2];
                ret[1] = ret[3];
                ret[2] = tb1;
                ret[3] = tb2;
            }

            return ret;
        }

        #endregion

    }
}
