/*
 * Shows the contents of a PLC data-logger block as a live graph and event list. A BackgroundWorker
 * loop reads the block's memory over App.Channel into a local copy, m_buffer. It finds the newly
 * written records, parses them into TPoint samples and queues unseen ones in m_newdata. A 500 ms
 * UI timer drains that queue into the chart with AddData or into the list with AddSpecialData. The
 * worker and the timer coordinate through Monitor on this. The caller's m_semaphore serialises
 * each read cycle and DeleteGraph's reset. The first cycle reads the whole block; later cycles
 * read at most ten records from m_index.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using LorleLor.Math;
using RalroVio.Controls;
using PLCSketch.Properties;
using SelriVo.Designer;
using Timer = System.Windows.Forms.Timer;
using Track = DataLoggers.Track;

namespace PLCSketch.UI
{
    internal class UIDataLoggerGraph : UIGraph
    {
        private byte m_plccode;
        /// <summary>
        /// Clone of the DB pin's structure. Atoms from index 2 describe the logged variables, and
        /// Len() is the record stride used by ReadData and CheckLastIndex.
        /// </summary>
        private StructType m_struct;
        private DataLoggerBlock m_block;
        private IContainer components;
        /// <summary>
        /// Lock object supplied by the caller. It is held for a whole worker read cycle, during
        /// DeleteGraph and during ReadData2.
        /// </summary>
        private object m_semaphore;
        /// <summary>
        /// Absolute PLC address of the DB pin; together with m_len, the byte length that sizes
        /// m_buffer, it bounds every read.
        /// </summary>
        private int m_address;
        private int m_len;
        /// <summary>
        /// True until the worker has handled the first full-block read. ReadData, the worker and
        /// the tick handler branch on it.
        /// </summary>
        private bool m_firstloop;

        /// <summary>
        /// Latest timestamp accepted by CheckLastIndex across calls. Records older than it mark the
        /// end of fresh data.
        /// </summary>
        private DateTime m_olddate;

        /// <summary>
        /// Byte offset in m_buffer where the next incremental read starts; it wraps to 0 at the end
        /// of the block.
        /// </summary>
        private int m_index;
        /// <summary>
        /// Local copy of the PLC block, filled whole on the first loop and then patched record by
        /// record.
        /// </summary>
        private byte[] m_buffer;

        /// <summary>
        /// Every point already queued, kept sorted and used to skip duplicates.
        /// </summary>
        private ArrayList m_olddata;
        /// <summary>
        /// Points parsed but not yet drawn. The worker fills it and the tick handler empties it,
        /// both under Monitor on this.
        /// </summary>
        private ArrayList m_newdata;
        private BackgroundWorker backThread;
        private Timer tmrUpdated;
        private Track[] m_tracks;
        /// <summary>
        /// Worker loop flag, set when DoWork starts and cleared when the form closes.
        /// </summary>
        private bool m_work;
        /// <summary>
        /// Optional per-variable overrides; a null array or a null entry falls back to the
        /// structure's atom.
        /// </summary>
        private TrackDescriptor[] m_tracksdescriptor;

        public UIDataLoggerGraph()
        {
            // Non deve essere utilizzato
            InitializeComponent();
            m_struct = null;
        }

        /// <summary>
        /// Sets up the reader for one logger block and starts it. The worker begins polling the PLC
        /// and the timer begins draining results.
        /// </summary>
        public UIDataLoggerGraph(TimeTypes timetype, DataLoggerBlock block, Object semaphore,
                                 TrackDescriptor[] tracksdescriptor) : base(timetype)
        {
            // Must run first: it creates tmrUpdated and backThread, which the progress setup and
            // the start calls below use.
            InitializeComponent();
            m_firstloop = true;
            m_tracksdescriptor = tracksdescriptor;
            // Inizializza gli oggetti di ambiente
            PLC plc = block.GetPLC();
            m_block = block;
            tlsProgress.Visible = true;
            m_olddate = DateTime.MinValue;
            m_newdata = new ArrayList();
            m_olddata = new ArrayList();

            m_semaphore = semaphore;

            // Inizializza il la struttura del graph logger in base alle variabili
            m_plccode = plc.Code;
            Pin dbpin = m_block.GetPin("DB");
            // Type changes below are made on the object returned by Clone, not on the one
            // GetStructure returns.
            m_struct =
                (StructType) (plc.Project.GetStructure(dbpin.StructureName)).Clone();

            // Descriptor k retypes atom k+2 for k = 0 to 4, only when the block has more than k
            // variables. ParseBuffer then decodes those PLC bytes with the descriptor's type.
            if (tracksdescriptor != null)
            {
                // Assegna il tipo di variabile rispetto al buffer di lettura letto da PLC

                if (tracksdescriptor[0] != null && block.VarCount >= 1)
                    ((Atom) m_struct.Atoms[2]).Type = tracksdescriptor[0].Type;

                if (tracksdescriptor[1] != null && block.VarCount >= 2)
                    ((Atom) m_struct.Atoms[3]).Type = tracksdescriptor[1].Type;

                if (tracksdescriptor[2] != null && block.VarCount >= 3)
                    ((Atom) m_struct.Atoms[4]).Type = tracksdescriptor[2].Type;

                if (tracksdescriptor[3] != null && block.VarCount >= 4)
                    ((Atom) m_struct.Atoms[5]).Type = tracksdescriptor[3].Type;

                if (tracksdescriptor[4] != null && block.VarCount >= 5)
                    ((Atom) m_struct.Atoms[6]).Type = tracksdescriptor[4].Type;
            }

            m_address = dbpin.AbsoluteAddress;
            m_len = m_block.GetByteLen(dbpin);
            m_buffer = new byte[m_len];
            tlsProgress.Visible = true;
            // The progress scale grows with block size: for a 2000-byte buffer and the 500 ms
            // interval it is 1 + 2000*1.5/500 = 7 steps.
            tlsProgress.Maximum = 1 + (int) (m_buffer.Length*1.5f/tmrUpdated.Interval);
            tlsProgress.Value = 0;
            backThread.RunWorkerAsync();
            tmrUpdated.Start();
            this.InitializeTracks();
            FormClosing += UIDataLoggerGraph_FormClosing;
        }

        /// <summary>
        /// Stops the timer and clears m_work, so the worker loop ends after its current pass.
        /// </summary>
        private void UIDataLoggerGraph_FormClosing(object sender, FormClosingEventArgs e)
        {
            tmrUpdated.Stop();
            m_work = false;
            backThread.Dispose();
        }

        /// <summary>
        /// Creates one chart track per logged variable. Labels, formula and type come from the
        /// descriptor when one is given. Otherwise they come from atom offset + i, with the type
        /// from XType(i).
        /// </summary>
        public void InitializeTracks()
        {

            m_tracks = new Track[m_block.VarCount];
            Atom atom;
            Watch watch = null;

            var offset = 0;
            // Variable atoms start at index 2 in both time modes.
            if (!m_block.TisDateTime)
                offset = 2;
            else
                offset = 2;

            for (var i = 0; i < m_block.VarCount; i++)
            {
                atom = (Atom) m_struct.Atoms[offset + i];
                watch = new Watch();
                if (m_tracksdescriptor == null || m_tracksdescriptor[i] == null)
                {
                    watch.Name = atom.Name;
                    watch.Remark = atom.Remark;
                    watch.Formula = atom.Formula;
                    watch.Format = atom.Format;
                    watch.EU = atom.EU;
                    watch.Type = m_block.XType(i);
                }
                else
                {
                    watch.Name = m_tracksdescriptor[i].Name;
                    watch.Remark = m_tracksdescriptor[i].Remark;
                    watch.Formula = m_tracksdescriptor[i].Formula;
                    watch.Format = m_tracksdescriptor[i].Format;
                    watch.EU = m_tracksdescriptor[i].EU;
                    watch.Type = m_tracksdescriptor[i].Type;
                }

                m_tracks[i] = AddTrack(watch, watch.Name, watch.Format, watch.EU, watch.Remark);
                m_tracks[i].MinDevToSample = 0;
            }
        }

        /// <summary>
        /// Turns a run of raw records into TPoint objects sorted by CompareTo. Records are st.Len()
        /// bytes apart, and each begins with a code byte. Bytes +1 to +6 hold seconds, minutes,
        /// hours, day, month and year minus 2000. Code 0xA0 carries variable values, 0xA1 to 0xA5
        /// are events with a fixed description, and any other code ends the walk.
        /// </summary>
        private ArrayList ParseBuffer(ref byte[] buffer)
        {
            DateTime datetime;
            DoubleParser parser = new DoubleParser();
            // Formulas refer to the raw value as Me; its value is set before each Evaluate.
            parser.AddVariable("Me", 0);

            float value = 0;
            int offset = 0, offsetvalue = 0;
            Atom atom;

            ArrayList data = new ArrayList();
            StructType st = m_block.CreateCompatibleStruct();

            // Values begin at byte 4 of a record in the mode without dates, and at byte 7 with
            // dates, right after the six date bytes.
            if (!m_block.TisDateTime)
            {
                offset = 2;
                offsetvalue = 4;
            }
            else
            {
                offset = 2;
                offsetvalue = 7;
            }

            int index = 0;
            while (index < buffer.Length)
            {
                // The date is decoded for every record. An impossible date, such as month 0 from
                // zeroed bytes, becomes MinValue.
                int i = index + 1;
                try
                {
                    datetime = new DateTime(buffer[i + 5] + 2000, buffer[i + 4], buffer[i + 3], buffer[i + 2],
                                            buffer[i + 1], buffer[i]);
                }
                catch
                {
                    datetime = DateTime.MinValue;
                }

                TPoint point = new TPoint();
                point.Code = buffer[index];
                if (buffer[index] == 0xA0)
                {
                    // Values are packed back to back from offsetvalue, each moving i on by its
                    // atom's Len().
                    i = index + offsetvalue;
                    for (int j = 0; j < m_block.VarCount; j++)
                    {
                        atom = (Atom) m_struct.Atoms[offset + j];
                        // Int and UInt read two bytes in BitConverter's byte order, and Char reads
                        // one signed byte. A Byte atom whose variable is a Bit yields 0 or 1.
                        if (atom.Type == Pin.Types.Int)
                            value = BitConverter.ToInt16(buffer, i);
                        if (atom.Type == Pin.Types.UInt)
                            value = BitConverter.ToUInt16(buffer, i);
                        if (atom.Type == Pin.Types.Byte)
                        {
                            if (m_block.XType(j) == Pin.Types.Bit)
                            {
                                if (buffer[i] == 0)
                                    value = 0;
                                else
                                    value = 1;
                            }
                            else
                                value = buffer[i];
                        }
                        if (atom.Type == Pin.Types.Char)
                            value = (sbyte)buffer[i];
                        // Bit values and atoms without a formula are stored raw. Otherwise the
                        // formula is applied: raw 1234 with formula Me/100 gives 12.34.
                        if (atom.Formula == "" || m_block.XType(j) == Pin.Types.Bit)
                            point.Value[j] = value;
                        else
                        {
                            parser.SetVariableValue("Me", value);
                            point.Value[j] = (float)parser.Evaluate(atom.Formula);
                        }

                        i += atom.Len();
                    }
                }
                else if (buffer[index] == 0xA1) // Manca Alimentazione
                {
                    point.Description = "Manca Alimentazione";
                    point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                }
                else if (buffer[index] == 0xA2) // Reset o Alimentazione ON
                {
                    point.Description = "Reset o Alimentazione ON";
                    point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                }
                else if (buffer[index] == 0xA3) // WDog
                {
                    point.Description = "Watch Dog";
                    point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                }
                else if (buffer[index] == 0xA5) // Run
                {
                    point.Description = "Run";
                    point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                }
                else if (buffer[index] == 0xA4) // Stop
                {
                    point.Description = "Stop";
                    point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                }
                else
                {
                    // An unknown code, including the 0 of an empty slot, stops parsing the rest of
                    // the buffer.
                    break;
                }

                point.Time = datetime;
                point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;

                data.Add(point);
                index += st.Len();
            }
            // Sorting goes through TPoint.CompareTo, so points come out in time order in DATETIME
            // mode.
            data.Sort();

            return data;
        }

        /// <summary>
        /// Refreshes m_buffer from the PLC and moves m_index to where the next read should start.
        /// Returns false when ReadMemory fails. The worker calls it with m_semaphore held.
        /// </summary>
        public bool ReadData()
        {
            int len = 0;
            // First loop: read the whole block and position m_index from the first record
            // CheckLastIndex rejects.
            if (m_firstloop)
            {
                m_index = 0;
                m_olddate = DateTime.MinValue;
                if (App.Channel.ReadMemory(m_plccode, m_address, m_len, ref m_buffer))
                {
                    // Index del prossimo record
                    m_index = CheckLastIndex(m_buffer);
                    // A rejected record at offset k > 0 puts m_index on the record before it, k -
                    // Len(), so that record is read again. With Len() 12 and k 120, m_index is
                    // 108. If every record passes (-1), m_index goes to the last record slot.
                    if (m_index > 0)
                        m_index -= m_struct.Len();
                    else if (m_index == 0)
                        m_index = 0;
                    else
                        m_index = m_buffer.Length - m_struct.Len();
                    return true;
                }
                return false;
            }

            // Later loops read at most ten records and never past the block end. With m_len 1200,
            // Len() 12 and m_index 1140, len is min(60, 120) = 60.
            len = Math.Min(m_len - m_index, m_struct.Len()*10);
            var buffertemp = new byte[len];

            if (App.Channel.ReadMemory(m_plccode, m_address + m_index, len, ref buffertemp))
            {
                // Cerca l'indice dell'ultimo record utilizzabile
                int usedlen = 0;
                // Only records before the first rejected one are copied; -1 means all len bytes
                // are usable.
                int lastindex = CheckLastIndex(buffertemp);

                // Verifica se bisogna chiudere il ciclo
                if (lastindex == -1)
                    usedlen = len;
                else
                    usedlen = lastindex;

                // Aggiorna il buffer
                for (int i = 0; i < usedlen; i += m_struct.Len())
                {
                    // Copies one record at a time into m_buffer at m_index.
                    for (int j = 0; j < m_struct.Len(); j++)
                        m_buffer[m_index + i + j] = buffertemp[i + j];
                }
                // Calcola il nuovo m_index
                if (lastindex >= 0)
                    m_index += lastindex;
                else
                    m_index += len;
                // Controlla il buffer
                if (m_index >= m_buffer.Length)
                    m_index = 0;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Walks the buffer a record at a time and returns the byte offset of the first record that
        /// is not new data, or -1 when all are. A record is rejected when its code byte is 0. With
        /// dates, it is also rejected when its date is invalid, earlier than the record before it,
        /// or earlier than m_olddate.
        /// </summary>
        private int CheckLastIndex(byte[] buffer)
        {
            // Restituicsce -1 se tutti i record sono utilizzabili, restituisce l'indice dell'ultimo utilizzabile
            int index = -1;
            DateTime olddate = DateTime.MinValue;
            DateTime newdate = DateTime.MinValue;
            for (int i = 0; i < buffer.Length; i += m_struct.Len())
            {
                // Zero code marks an empty slot. m_olddate takes the last decoded date, which
                // stays MinValue when the block has no dates.
                if (buffer[i] == 0)
                {
                    index = i;
                    m_olddate = newdate;
                    break;
                }
                if (m_block.TisDateTime)
                {
                    try
                    {
                        newdate = new DateTime(buffer[1 + i + 5] + 2000, buffer[1 + i + 4], buffer[1 + i + 3],
                                               buffer[1 + i + 2],
                                               buffer[1 + i + 1], buffer[1 + i]);
                        // Older than the previous record in this buffer is where newer data stops.
                        // The last good date becomes the new reference for later calls.
                        if (newdate < olddate)
                        {
                            index = i;
                            m_olddate = olddate;
                            break;
                        } if (newdate < m_olddate)
                        {
                            index = i;
                            break;
                        }
                        olddate = newdate;
                    }
                    catch
                    {
                        // An impossible date also ends the usable run.
                        newdate = DateTime.MinValue;
                        index = i;
                        break;
                    }
                }
            }
            return index;
        }

        /// <summary>
        /// Reads the whole DB block in one call under m_semaphore. For each variable it adds a new
        /// track and scans the records into TPoint objects in a local list. It does not touch
        /// m_buffer, m_index or the worker's queues.
        /// </summary>
        public void ReadData2()
        {
            Monitor.Enter(m_semaphore);
            try
            {
            StructType st = m_block.CreateCompatibleStruct();
            DoubleParser parser = new DoubleParser();
            ArrayList data = new ArrayList();

            Pin db = m_block.GetPin("DB");
            byte[] buffer = new byte[m_block.GetByteLen(db)];
            if (App.Channel.ReadMemory(m_plccode, db.AbsoluteAddress, m_block.GetByteLen(db), ref buffer))
            {
                Watch watch = null;
                Atom atom;
                DateTime datetime;
                float value = 0;
                int offset = 0;
                int offsetvalue = 0;
                int index = 0;

                Track[] tracks = new Track[m_block.VarCount];

                if (!m_block.TisDateTime)
                {
                    offset = 2;
                    offsetvalue = 4;
                }
                else
                {
                    offset = 2;
                    offsetvalue = 7;
                }

                for (int j = 0; j < m_block.VarCount; j++)
                {
                    atom = (Atom) m_struct.Atoms[offset + j];
                    watch = new Watch();
                    watch.Type = m_block.XType(j);
                    watch.Name = atom.Name;
                    watch.Remark = atom.Remark;
                    watch.Formula = atom.Formula;
                    watch.Format = atom.Format;
                    watch.EU = atom.EU;
                    tracks[j] = AddTrack(watch, watch.Name, watch.Format, watch.EU, watch.Remark);
                    tracks[j].MinDevToSample = 0;
                    // The loop's own i++ plus the i += st.Len() - 1 at the end of the body moves i
                    // exactly one record per pass.
                    for (int i = 0; i < buffer.Length; i++)
                    {
                        index = i;
                        if (buffer[i] == 0xA0)
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            // The date is built without a try, so an impossible date throws; the
                            // finally block still releases m_semaphore.
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                    buffer[index + 2],
                                                    buffer[index + 1], buffer[index]);
                            index = i + offsetvalue;
                            if (atom.Type == Pin.Types.Int)
                                value = BitConverter.ToInt16(buffer, index);
                            if (atom.Type == Pin.Types.UInt)
                                value = BitConverter.ToUInt16(buffer, index);
                            if (atom.Type == Pin.Types.Byte)
                            {
                                if (watch.Type == Pin.Types.Bit)
                                {
                                    if (buffer[index] == 0)
                                        value = 0;
                                    else
                                        value = 1;
                                }
                                else
                                    value = buffer[index];
                            }
                            if (atom.Type == Pin.Types.Char)
                                value = (sbyte)buffer[index];
                            point.Time = datetime;
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            if (atom.Formula == "")
                                point.Value[j] = value;
                            else
                            {
                                parser.SetVariableValue("Me", value);
                                point.Value[j] = (float)parser.Evaluate(atom.Formula);
                            }
                            data.Add(point);
                        }
                        else if (buffer[i] == 0xA1) // Manca Alimentazione
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                       buffer[index + 2],
                                                       buffer[index + 1], buffer[index]);
                            point.Time = datetime;
                            point.Description = "Manca Alimentazione";
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            data.Add(point);
                        }
                        else if (buffer[i] == 0xA2) // Reset o Alimentazione ON
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                       buffer[index + 2],
                                                       buffer[index + 1], buffer[index]);
                            point.Time = datetime;
                            point.Description = "Reset o Alimentazione ON";
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            data.Add(point);
                        }
                        else if (buffer[i] == 0xA3) // WDog
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                       buffer[index + 2],
                                                       buffer[index + 1], buffer[index]);
                            point.Time = datetime;
                            point.Description = "Watch Dog";
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            data.Add(point);
                        }
                        else if (buffer[i] == 0xA4) // Stop
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                       buffer[index + 2],
                                                       buffer[index + 1], buffer[index]);
                            point.Time = datetime;
                            point.Description = "Stop";
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            data.Add(point);
                        }
                        else if (buffer[i] == 0xA5) // Run
                        {
                            TPoint point = new TPoint();
                            point.Code = buffer[i];
                            index = i + 1;
                            datetime = new DateTime(buffer[index + 5] + 2000, buffer[index + 4], buffer[index + 3],
                                                       buffer[index + 2],
                                                       buffer[index + 1], buffer[index]);
                            point.Time = datetime;
                            point.Description = "Run";
                            point.TimeType = m_block.TisDateTime ? TimeTypes.DATETIME : TimeTypes.RECORD;
                            data.Add(point);
                        }
                        else
                        {
                            break;
                        }
                        i += st.Len() - 1;
                    }
                    data.Sort();
                    foreach (TPoint point in data)
                    {
                        for (j = 0; j < m_block.VarCount; j++)
                        {
                        }
                    }
                }
            }

            }
            finally
            {
                Monitor.Exit(m_semaphore);
            }
        }

        #region Codice generato da Progettazione Windows Form

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.backThread = new System.ComponentModel.BackgroundWorker();
            this.tmrUpdated = new System.Windows.Forms.Timer(components);
            this.SuspendLayout();
            // 
            // backThread
            // 
            this.backThread.DoWork +=
                new System.ComponentModel.DoWorkEventHandler(this.backThread_DoWork);
            // 
            // tmrUpdated
            // 
            this.tmrUpdated.Interval = 500;
            this.tmrUpdated.Tick += new System.EventHandler(this.tmrUpdated_Tick);
            // 
            // UIDataLoggerGraph
            // 
            this.ClientSize = new System.Drawing.Size(784, 406);
            this.Name = "UIDataLoggerGraph";
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Each pass takes m_semaphore, advances the read with ReadData, and takes the bytes
        /// between the old and new m_index. It parses them and queues points not seen before, then
        /// sleeps. Exceptions inside a pass are swallowed, so polling continues.
        /// </summary>
        private void backThread_DoWork(object sender, DoWorkEventArgs e)
        {
            m_work = true;
            while (m_work)
            {
                Monitor.Enter(m_semaphore);
                try
                {   
                    var indexold = m_index;
                    var nreadok = ReadData();
                    if (nreadok)
                    {
                        int lenlastread;

                        // The first pass covers the whole block, 0 to m_buffer.Length. Later
                        // passes end at the new m_index.
                        if (m_firstloop)
                        {
                            indexold = 0;
                            lenlastread = m_buffer.Length;
                            m_firstloop = false;

                        }
                        else lenlastread = m_index;
                        byte[] bufferok = null;
                        // Held while points are built and queued, so the tick handler never drains
                        // m_newdata mid-update.
                        Monitor.Enter(this);
                        try
                        {
                        // New bytes run from indexold to lenlastread; when m_index has wrapped,
                        // the range is split. With length 1000, indexold 900 and m_index 100, that
                        // is 100 tail bytes from 900 plus 100 from 0, 200 in all.
                        if (indexold < lenlastread)
                        {
                            bufferok = new byte[lenlastread - indexold];
                            Array.Copy(m_buffer, indexold, bufferok, 0, lenlastread - indexold);
                        }
                        else if (indexold > lenlastread)
                        {
                            bufferok = new byte[lenlastread + (m_buffer.Length - indexold)];
                            Array.Copy(m_buffer, indexold, bufferok, 0, m_buffer.Length - indexold);
                            Array.Copy(m_buffer, 0, bufferok, m_buffer.Length - indexold, lenlastread);
                        }
                        // Equal offsets mean nothing new was read, so parsing is skipped.
                        if (indexold != lenlastread)
                        {
                            var data = ParseBuffer(ref bufferok);
                            for (int i = 0; i < data.Count; i++)
                            {
                                // A point counts as seen when CompareTo returns 0 against any
                                // stored point: same Time in DATETIME mode, same Count otherwise.
                                bool found = false;
                                for (int j = 0; j < m_olddata.Count; j++)
                                    if (((TPoint)m_olddata[j]).CompareTo((TPoint)data[i]) == 0)
                                    {
                                        found = true;
                                        break;
                                    }
                                if (found == false)
                                    m_newdata.Add(data[i]);
                            }
                            m_newdata.Sort();
                            // Queued points also go into m_olddata, so later passes skip them.
                            m_olddata.AddRange(m_newdata);
                            m_olddata.Sort();
                        }
                        }
                        finally
                        {
                            Monitor.Exit(this);
                        }
                        // Extra pause after a successful read, on top of the one after the lock is
                        // released.
                        Thread.Sleep(100);
                    }
                }
                catch
                {
                }
                // Released outside the try/catch, so it also runs after a swallowed exception.
                Monitor.Exit(m_semaphore);
                Thread.Sleep(100);
            }
        }
        
        #endregion
        /// <summary>
        /// Clears the graph and resets the reader under m_semaphore, so the worker's next pass
        /// reads the whole block again as on startup. The toolbar stays disabled until the tick
        /// handler sees the first loop finished.
        /// </summary>
        protected override bool DeleteGraph()
        {
            base.DeleteGraph();
            Monitor.Enter(m_semaphore);
            m_firstloop = true;
            m_index = 0;
            m_olddate = DateTime.MinValue;

            m_olddata.Clear();
            m_newdata.Clear();
            tlb.Enabled = false;
            tlsProgress.Value = 0;
            Array.Clear(m_buffer, 0, m_buffer.Length);
            tlbShowCursor.Pushed = false;
            chart.ShowCursor = false;
            Monitor.Exit(m_semaphore);
            return true;
        }

        /// <summary>
        /// Runs on the UI thread. The timer is stopped on entry and restarted at the end, so a slow
        /// drain never overlaps the next tick.
        /// </summary>
        private void tmrUpdated_Tick(object sender, EventArgs e)
        {
            tmrUpdated.Stop();
            // After the first load, a full bar shows this tick has points to draw and an empty one
            // that it has none.
            if (!m_firstloop)
            {
                if (m_newdata.Count > 0)
                    tlsProgress.Value = tlsProgress.Maximum;
                else
                    tlsProgress.Value = 0;
            }
            // TryEnter keeps the UI from blocking while the worker holds the lock; undrained
            // points wait for the next tick.
            if (Monitor.TryEnter(this))
            {
                float[] values = new float[m_block.VarCount];
                foreach (TPoint point in m_newdata)
                {
                    for (int i = 0; i < m_block.VarCount; i++)
                    {
                        // A 0xA0 point fills values and is drawn once, when the last variable has
                        // been copied. An event point adds one list row and leaves the inner loop.
                        if (point.Code == 0xA0) // primo valore
                        {
                            values[i] = point.Value[i];
                            if (i == m_block.VarCount - 1) // tutti inseriti
                            {
                                AddData(point.Time, values, values.Length);
                            }
                        }
                        else
                        {
                            AddSpecialData(point.Time, point.Description);
                            break;
                        }
                    }
                }
                m_newdata.Clear();
                Monitor.Exit(this);
            }
            if (m_firstloop)
            {
                // During the first load the bar creeps up one step per tick but stops below 80% of
                // Maximum. The toolbar stays disabled with a wait cursor until the worker clears
                // m_firstloop.
                if (tlsProgress.Value < (int) (tlsProgress.Maximum*0.8f))
                    tlsProgress.Value++;
                Cursor = Cursors.WaitCursor;
                tlb.Enabled = false;
            }
            else
            {
                tlb.Enabled = true;
                Cursor = Cursors.Arrow;
            }
            tmrUpdated.Start();
        }

        /// <summary>
        /// Adds an event row to the data list: time and date in column 0, the description in column
        /// 1 and "-" in every other column. Monitor is reentrant, so the tick handler, which
        /// already holds the lock on this, can call it.
        /// </summary>
        public void AddSpecialData(DateTime datetime, string description)
        {
            Monitor.Enter(this);
            ListViewItem.ListViewSubItem[] subitems = new ListViewItem.ListViewSubItem[lswData.Columns.Count];
            subitems[0] = new ListViewItem.ListViewSubItem();
            subitems[0].Text = datetime.ToLongTimeString() + " " + datetime.ToShortDateString();
            subitems[1] = new ListViewItem.ListViewSubItem();
            subitems[1].Text = description;
            for (int i = 2; i < lswData.Columns.Count; i++)
            {
                subitems[i] = new ListViewItem.ListViewSubItem();
                subitems[i].Text = "-";
            }
            ListViewItem item = new ListViewItem(subitems, 0);
            item.Tag = null;
            lswData.Items.Add(item);
            Monitor.Exit(this);

        }
    }
}
