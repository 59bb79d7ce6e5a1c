using System;
using System.Collections;
using System.Linq;
using System.Text;
using LorleLor.Serialization;
using System.IO;
using PLCSketch.Controls;

namespace PLCSketch
{
    /// <summary>
    /// Classe che rappresenta il pannello operatore
    /// </summary>
    [FileVersion("CFG_V01")]
    public class OperatorPanel : ICloneable
    {
        /// <summary>
        /// Contatore nodi analizzati in ricerca dei sincronizzati in heter sketch
        /// </summary>
        public static int AnalyzedNodes = 0;

        /// <summary>
        /// Contatore nodi sincronizzati
        /// </summary>
        public static int SyncronizedNodes = 0;

        /// <summary>
        /// Contatore nodi aggiunti
        /// </summary>
        public static int AddedNodes = 0;

        /// <summary>
        /// Contatore nodi sincronizzati di utente
        /// </summary>
        public static int UserNodes = 0;

        /// <summary>
        /// Indirizzo stato master/slave
        /// </summary>
        public const int ADDRESS_MASTERSLAVE = 534;

        /// <summary>
        /// Indirizzo codice di partenza del polling
        /// </summary>
        public const int ADDRESS_POLLINGSTART = 524;

        /// <summary>
        /// Indirizzo codice di arrivo del polling
        /// </summary>
        public const int ADDRESS_POLLINGEND = 525;

        /// <summary>
        /// Bit dello stato master/slave
        /// </summary>
        public const int BIT_MASTERSLAVE = 1;

        /// <summary>
        /// Indirizzo codice pannello
        /// </summary>
        public const int ADDRESS_CODE = 513;

        /// <summary>
        /// Indirizzo versione sistema operativo
        /// </summary>
        public const int ADDRESS_OSVERSION = 892;

        /// <summary>
        /// Indirizzo riga 0 del nodo
        /// </summary>
        public const int ADDRESS_NODE_ROW0 = 1280;

        /// <summary>
        /// Indirizzo riga 1 del nodo
        /// </summary>
        public const int ADDRESS_NODE_ROW1 = 1342;

        /// <summary>
        /// Indirizzo password utente 1
        /// </summary>
        public const int ADDRESS_USER1 = 65560;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint EZ80CLOCK_ADDRESS = 0x000000;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint NODES_ADDRESS = 0xA00100;

        /// <summary>
        /// Dimensione massima in nodi
        /// </summary>
        public static uint NODES_MAXLEN = 65535;

        /// <summary>
        /// Lunghezza di ogni nodo nel blocco di allocazione in bytes
        /// </summary>
        public static uint NODES_LEN = 32;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint STRING_ADDRESS = 0xA80000;

        /// <summary>
        /// Dimensione massima in caratteri
        /// </summary>
        public static uint STRING_MAXLEN = 57344;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint EU_ADDRESS = 0xA8E000;

        /// <summary>
        /// Dimensione massima in EUs
        /// </summary>
        public static uint EU_MAXLEN = 4095;

        /// <summary>
        /// Lunghezza di ogni EU nel blocco di allocazione in bytes
        /// </summary>
        public static uint EU_LEN = 34;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint CFG_ADDRESS = 0x000000;

        /// <summary>
        /// Indirizzo di copia
        /// </summary>
        public static uint BITMAP_ADDRESS = 0xA40000;

        /// <summary>
        /// Configurazione generale
        /// </summary>
        [BinSerializable(0)]
        public byte[] Configuration;

        /// <summary>
        /// Nome pannello
        /// </summary>
        [BinSerializable(10), Browsable("Nome", "Nome del pannello operatore", "Generale")]
        public string Name;

        /// <summary>
        /// Descrizione pannello
        /// </summary>
        [BinSerializable(11), Browsable("Descrizione", "Descrizione del pannello operatore", "Generale")]
        public string Remark;

        [BinSerializable(12)]
        public byte ReservedByte1;

        [BinSerializable(13)]
        public string ReservedString1;

        /// <summary>
        /// Number of users that GenerateSecurityNode exports. User groups numbered above this value
        /// still get built, but with Export = false. Both the constructor and
        /// SetDefaultConfiguration set it to 3. It is a serialized field and is not stored in the
        /// Configuration block.
        /// </summary>
        [BinSerializable(14)]
        public int Users;

        [BinSerializable(15)]
        public string ReservedString2;

        [BinSerializable(16)]
        public int ReservedInt2;

        [BinSerializable(17)]
        public byte ReservedByte2;

        [BinSerializable(18)]
        public byte ReservedByte3;

        /// <summary>
        /// SetDefaultConfiguration turns this on, so by default the compiled menu wraps from the
        /// last node back to the first.
        /// </summary>
        [BinSerializable(19), Browsable("Menu ciclico", "Compila il menu in modo che dall'ultimo con la freccia in giù si vada al primo nodo.", "Generale")]
        public bool CyclicMenu;

        /// <summary>
        /// SetDefaultConfiguration enables all seven Syncro* options below, along with
        /// LinkToProject and SyncroExport.
        /// </summary>
        [BinSerializable(21)]
        public bool SyncroPanelStrings;

        [BinSerializable(22)]
        public bool SyncroFormulas;

        [BinSerializable(23)]
        public bool SyncroFormats;

        [BinSerializable(24)]
        public bool SyncroPositions;

        [BinSerializable(25)]
        public bool SyncroRemarks;

        [BinSerializable(26)]
        public bool SyncroRanges;

        [BinSerializable(27)]
        public bool SyncroAccessRights;

        /// <summary>
        /// Download switches. The constructor enables strings, EUs and menu, and leaves
        /// configuration and bitmap off.
        /// </summary>
        [BinSerializable(30)]
        public bool ConfigurationDownload;

        [BinSerializable(31)]
        public bool StringsDownload;

        [BinSerializable(32)]
        public bool EUsDownload;

        [BinSerializable(33)]
        public bool BitmapDownload;

        [BinSerializable(34)]
        public bool MenuDownload;

        /// <summary>
        /// Merge replaces this tree with a clone of the tree it is given. FirstLevelPage has no
        /// storage of its own and lives in this node's DisplayViewType, so replacing Root also
        /// changes what FirstLevelPage reports.
        /// </summary>
        [BinSerializable(35)]
        public GroupNode Root;

        [BinSerializable(50)]
        public string ReservedString3;

        [BinSerializable(51)]
        public string ReservedString4;

        [BinSerializable(52)]
        public string ReservedString5;

        /// <summary>
        /// The constructor sets this to 2.
        /// </summary>
        [BinSerializable(53), Browsable("Fasce Programmi Orari", "Numero di fasce da generare come esportabili durante la compilazione e la sincronizzazione del progetto.", "Programmi")]
        public int PONOFFBands;

        [BinSerializable(54)]
        public int ReservedInt3;

        [BinSerializable(55)]
        public int ReservedInt4;

        [BinSerializable(56)]
        public bool ReservedBool1;

        /// <summary>
        /// SetDefaultConfiguration sets this and SyncroExport to true.
        /// </summary>
        [BinSerializable(57)]
        public bool LinkToProject;

        [BinSerializable(58)]
        public bool SyncroExport;

        /// <summary>
        /// Menù da compilare
        /// </summary>
        [BinSerializable(60)]
        public GroupNode RootToDownload;

        /// <summary>
        /// Restituisce la stringa dei livelli di sicurezza
        /// </summary>
        public string GetSecurityString()
        {
            // Joins the four level labels with the single character U+00FF in place of ';'. The
            // labels come out in the order of SecurityLevels values 0 to 3 (Guest, Maintainer,
            // PlantAdmin, Admin).
            return "Ospite;Man.;Gest.;Amm.".Replace(';', '\u00FF');
        }

        /// <summary>
        /// Imposta il nodo di default
        /// </summary>
        public void SetDefaultNode(BaseNode defaultnode)
        {
            // Walks the whole RootToDownload tree. Afterwards at most one node has IsDefault set:
            // the node that is the very same object as defaultnode. A node taken from Root, or a
            // clone, is never reference-equal to one in RootToDownload, so passing it clears every
            // flag.
            SetDefaultNodeRecursive(RootToDownload, defaultnode);
        }

        /// <summary>
        /// Imposta ricorsivamente il nodo di default
        /// </summary>
        public void SetDefaultNodeRecursive(BaseNode root, BaseNode defaultnode)
        {
            // The flag is assigned rather than only set to true, so the same pass also clears any
            // earlier default. Matching is by object identity, not by ID or name.
            root.IsDefault = ReferenceEquals(root, defaultnode);
            // Depth-first over root.Nodes. A null root throws on the IsDefault access before any
            // node below it is visited.
            foreach (BaseNode item in root.Nodes)
                SetDefaultNodeRecursive(item, defaultnode);
        }

        /// <summary>
        /// Restituisce il nodo di default
        /// </summary>
        public BaseNode GetDefaultNode()
        {
            // Stays null when no node in RootToDownload has IsDefault set.
            BaseNode defaultnode = null;
            GetDefaultNodeRecursive(RootToDownload, ref defaultnode);
            return defaultnode;
        }

        /// <summary>
        /// Cerca ricorsivamente il nodo di default
        /// </summary>
        public void GetDefaultNodeRecursive(BaseNode root, ref BaseNode defaultnode)
        {
            // Checked before the children (pre-order), so a flagged group wins over any flagged
            // descendant.
            if (root.IsDefault)
            {
                defaultnode = root;
                return;
            }
            foreach (BaseNode item in root.Nodes)
            {
                // Stops at the first hit. If several nodes carry the flag, for example after
                // loading a tree that was edited elsewhere, the one met first in depth-first order
                // is returned.
                GetDefaultNodeRecursive(item, ref defaultnode);
                if (defaultnode != null)
                    return;
            }
        }

        /// <summary>
        /// Abilita la pagina principale
        /// </summary>
        [BinSerializable(20), Browsable("Visualizza Pagine", "Visualizza il primo livello del menù a pagine", "Generale")]
        public bool FirstLevelPage
        {
            // Reports false whenever Root is null. Otherwise it is true only when Root shows its
            // children as PAGELIST.
            get { return (Root != null && Root.DisplayViewType == BaseNode.DisplayViewTypes.PAGELIST); }
            // While Root is null the assignment is dropped without effect. This is why the
            // constructor creates Root before it assigns this property.
            set { if (Root != null) Root.DisplayViewType = (value ? BaseNode.DisplayViewTypes.PAGELIST : BaseNode.DisplayViewTypes.ITEMLIST); }
        }

        /// <summary>
        /// Abilita il cicalino
        /// </summary>
        [Browsable("Abilita Cicalino", "Abilita cicalino del pannello", "Generale")]
        public bool BuzzerOn
        {
            // Byte 0 of Configuration is a flag byte: bit 0 BuzzerOn, bit 1 Master, bit 2 Polling,
            // bit 3 EnableSecurity, bit 4 ClockServer, bit 5 ScreenSaver, bit 6 BackLight, bit 7
            // BlinkBackLight. Each getter masks its own bit. With the defaults, bits 0, 1, 2 and 6
            // are set, which makes the byte 0x47.
            get
            {
                byte index = 0;
                byte bit = 0;
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 0;
                // Setting ORs in the mask, and clearing ANDs with its complement. For bit 0 the
                // clear mask is ~0x01 = 0xFE, which leaves the other seven flags unchanged.
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }

        /// <summary>
        /// Modalità del operatore
        /// </summary>
        [Browsable("Master", "Modo Master: Il pannello interroga i DDC per riempire i dati del proprio menù \n Modo Slave: I DDC scrivono sul display i dati per aggiornare il menù, i menù devono avere i campi variabile impostati nella propria area di memoria.", "Generale")]
        public bool Master
        {
            get
            {
                byte index = 0;
                byte bit = 1;
                // Bit 1. Enabling Polling or ClockServer forces this bit on, but clearing Master
                // does not clear either of them.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 1;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }

        /// <summary>
        /// Abilita il polling degli allarmi
        /// </summary>
        [Browsable("Polling", "Abilita il polling degli allarmi e del server orologio.", "Allarmi")]
        public bool Polling
        {
            get
            {
                byte index = 0;
                byte bit = 2;
                // Bit 2 of the flag byte.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 2;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
                // Enabling polling also turns Master on. Turning polling off leaves Master as it
                // was.
                if (value)
                    Master = true;
            }
        }

        /// <summary>
        /// Abilita la sicurezza
        /// </summary>
        [Browsable("Abilita Sicurezza", "Abilita il sistema di controllo delle login", "Sicurezza")]
        public bool EnableSecurity
        {
            get
            {
                byte index = 0;
                byte bit = 3;
                // Bit 3 of the flag byte. SetDefaultConfiguration leaves it clear.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 3;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }
        /// <summary>
        /// Abilita il polling dell'orologio
        /// </summary>
        [Browsable("Server Orologio", "Abilita il polling verso il server orologio, per la data e l'ora.", "Generale")]
        public bool ClockServer
        {
            get
            {
                byte index = 0;
                byte bit = 4;
                // Bit 4 of the flag byte.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 4;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
                // Like Polling, enabling the clock server forces Master on, and disabling it
                // leaves Master alone.
                if (value)
                    Master = true;
            }
        }

        /// <summary>
        /// Abilita il screen saver
        /// </summary>
        [Browsable("Nodo forzato", "Abilita il passaggio ad un nodo menù specificato dopo 5 minuti di inattività.", "Aspetto")]
        public bool ScreenSaver
        {
            get
            {
                byte index = 0;
                byte bit = 5;
                // Bit 5 of the flag byte. The node address that goes with this setting is kept
                // separately in bytes 7-8 (ScreenSaverNodeAddress).
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 5;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }

        /// <summary>
        /// Abilita la back light
        /// </summary>
        [Browsable("Spegne Retroilluminazione", "Spegne la retroilluminazione dopo un certo tempo di inattività.", "Aspetto")]
        public bool BackLight
        {
            get
            {
                byte index = 0;
                byte bit = 6;
                // Bit 6 of the flag byte, set by default.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 6;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }

        /// <summary>
        /// Blinka la back light
        /// </summary>
        [Browsable("Blink Retroilluminazione", "Fa lampeggiare la retroilluminazione dopo un certo tempo di inattività.", "Aspetto")]
        public bool BlinkBackLight
        {
            get
            {
                byte index = 0;
                byte bit = 7;
                // Bit 7, the top bit of the flag byte, clear by default.
                return (Configuration[index] & (1 << bit)) != 0;
            }
            set
            {
                byte index = 0;
                byte bit = 7;
                if (value)
                    Configuration[index] |= (byte)(1 << bit);
                else
                    Configuration[index] &= (byte)~(1 << bit);
            }
        }

        /// <summary>
        /// Indirizzo pannello
        /// </summary>
        [Browsable("Codice Pannello", "Codice del display necessario alla comunicazione", "Generale")]
        public byte Code
        {
            // Byte 1 holds the panel code. SetDefaultConfiguration writes 253, and the setter
            // accepts any byte value without checking.
            get { return Configuration[1]; }
            set { Configuration[1] = value; }
        }

        /// <summary>
        /// Reservato per write protection
        /// </summary>
        public byte WriteProtection
        {
            // Byte 2. SetDefaultConfiguration writes 0xA4 here.
            get { return Configuration[2]; }
            set { Configuration[2] = value; }
        }

        /// <summary>
        /// Indirizzo del menù radice
        /// </summary>
        public ushort RootAddress
        {
            // Bytes 3-4 hold a 16-bit value in the host's byte order, because BitConverter is used
            // for both reading and writing. On a little-endian machine the default 0x0100 is
            // stored as 0x00 then 0x01.
            get { return BitConverter.ToUInt16(new byte[] { Configuration[3], Configuration[3 + 1] }, 0); }
            set { 
                var b = BitConverter.GetBytes(value);
                Configuration[3] = b[0];
                Configuration[3 + 1] = b[1];
            }
        }

        /// <summary>
        /// Indirizzo delle EUs strings
        /// </summary>
        public ushort EUsAddress
        {
            // Bytes 5-6, with the same encoding as RootAddress. The default is 0xE000, numerically
            // the same as STRING_MAXLEN (57344) and as the distance from STRING_ADDRESS to
            // EU_ADDRESS.
            get { return BitConverter.ToUInt16(new byte[] { Configuration[5], Configuration[5 + 1] }, 0); }
            set
            {
                var b = BitConverter.GetBytes(value);
                Configuration[5] = b[0];
                Configuration[5 + 1] = b[1];
            }
        }

        /// <summary>
        /// Indirizzo del nodo di ritorno dopo uno screen save
        /// </summary>
        public ushort ScreenSaverNodeAddress
        {
            // Bytes 7-8, same encoding. The default 0x0100 equals the default RootAddress.
            get { return BitConverter.ToUInt16(new byte[] { Configuration[7], Configuration[7 + 1] }, 0); }
            set
            {
                var b = BitConverter.GetBytes(value);
                Configuration[7] = b[0];
                Configuration[7 + 1] = b[1];
            }
        }

        /// <summary>
        /// Duty
        /// </summary>
        public ushort Duty
        {
            // Bytes 9-10, same encoding. The default 200 is stored as 0xC8, 0x00 on a
            // little-endian host.
            get { return BitConverter.ToUInt16(new byte[] { Configuration[9], Configuration[9 + 1] }, 0); }
            set
            {
                var b = BitConverter.GetBytes(value);
                Configuration[9] = b[0];
                Configuration[9 + 1] = b[1];
            }
        }

        /// <summary>
        /// Delay alarm
        /// </summary>
        [Browsable("Intervallo Polling", "Intervallo espresso in centesimi di secondo tra le chiamate ai controllori in polling", "Allarmi")]
        public byte DelayAlarm
        {
            get { return Configuration[11]; }
            // Values below 5 are raised to 5, so 0 through 4 all store 5. The default 80 is kept
            // as is and, in the hundredths-of-a-second unit given by the property text, means 0.8
            // s between polls.
            set { Configuration[11] = Math.Max((byte)5, value); }
        }

        /// <summary>
        /// Codice ddc di partenza per controllare lo stato degli allarmi
        /// </summary>
        [Browsable("Dal DDC", "Codice DDC di partenza controllo allarmi", "Allarmi")]
        public byte StartPollingCode1
        {
            // Byte 12. The default 1 equals the default end code, so by default the polling range
            // covers a single DDC.
            get { return Configuration[12]; }
            set { Configuration[12] = value; }
        }

        /// <summary>
        /// Codice ddc di arrivo per controllare lo stato degli allarmi
        /// </summary>
        [Browsable("Al DDC", "Codice DDC di arrivo controllo allarmi", "Allarmi")]
        public byte EndPollingCode1
        {
            // Byte 13. Nothing checks that it is not below StartPollingCode1.
            get { return Configuration[13]; }
            set { Configuration[13] = value; }
        }


        /// <summary>
        /// Indirizzo dell'area in cui salvare i byte dello stato degli allarmi
        /// </summary>
        public uint AlarmStartAddress
        {
            // Bytes 14-16 hold a 24-bit value. The getter adds a zero fourth byte before
            // converting, and the setter writes only the three low bytes, so a value above
            // 0xFFFFFF loses its top byte. The default 0x0B0144 is stored as 0x44, 0x01, 0x0B on a
            // little-endian host.
            get { return BitConverter.ToUInt32(new byte[] { Configuration[ 14], Configuration[ 14 + 1] , Configuration[ 14 + 2],0 }, 0); }
            set { 
                var b = BitConverter.GetBytes(value);
                Configuration[ 14] = b[0];
                Configuration[ 14 + 1] = b[1];
                Configuration[ 14 + 2] = b[2];
            }
        }


        /// <summary>
        /// Byte della codifica allarmi
        /// </summary>
        public byte AlarmsBytes 
        {
            // Byte 17. The default is 8.
            get { return Configuration[ 17]; }
            set { Configuration[ 17] = value; }
        }

        /// <summary>
        /// Password dello sviluppatore
        /// </summary>
        [Browsable("Password Sviluppo", "Password sviluppatore supera il livello qualsiasi password anche quella amministratore", "Sicurezza")]
        public string DeveloperPassword
        {
            get {
                int index = 18;
                // Reads bytes 18-21 back as four characters, one per byte. The result is always
                // exactly four characters long, with spaces wherever the setter stored nothing.
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index +2], (char)Configuration[index + 3]}, 
                                0, 4));
            }
            set {
                // Upper-cases the input and pads it to four characters. Characters after the
                // fourth are ignored, and a null value throws at ToUpper before any byte is
                // touched.
                string tstring = value.ToUpper().PadRight(4,' ');
                byte index = 18;
                // All four bytes are blanked to 32 (space) first, so a shorter or partly rejected
                // input never leaves characters of the previous password behind.
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 18;
                // Only characters from '0' to 'Z' are copied. That range takes digits, upper-case
                // letters and the symbols ':' through '@' that lie between them; any other
                // character stays a space. For example "ab-1" becomes "AB-1", and because '-' is
                // below '0' the stored bytes are 'A', 'B', ' ', '1'.
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index+0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index+1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index+2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index+3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Password utente 1
        /// </summary>
        [Browsable("Utente 1 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword1
        {
            get{
                // Each user slot is five bytes, starting at byte 24: four password characters
                // followed by a level byte. User 1 uses bytes 24-27 and 28, and user 8 uses 59-62
                // and 63. GenerateSecurityNode uses the same five-byte stride for panel addresses.
                int index = 24;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index +2], (char)Configuration[index + 3]}, 
                                0, 4));
            }
            set {
                // Same rule as DeveloperPassword: upper-case, pad to four, blank all four bytes,
                // then copy only characters from '0' to 'Z'.
                string tstring = value.ToUpper().PadRight(4,' ');
                byte index = 24;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 24;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index+0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index+1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index+2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index+3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 1
        /// </summary>
        [Browsable("Utente 1 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level1
        {
            // The low nibble of byte 28 is the level. The high nibble holds the user number that
            // the setter writes.
            get { return (SecurityLevels)(Configuration[28] & 0x0F); }
            // Stores 0x10 | level, so Maintainer (1) becomes 0x11. Only the low four bits of the
            // level are kept, and every SecurityLevels value (0-4) fits in them.
            set { Configuration[28] = (byte)(0x10 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 2
        /// </summary>
        [Browsable("Utente 2 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword2
        {
            get
            {
                // User 2's password occupies bytes 29-32.
                int index = 29;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                // Same filter as the other password setters. A null value throws before the slot
                // is blanked.
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 29;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 29;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 2
        /// </summary>
        [Browsable("Utente 2 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level2
        {
            get { return (SecurityLevels)(Configuration[33] & 0x0F); }
            // The high nibble carries user number 2, so the default Maintainer is stored as 0x21.
            set { Configuration[33] = (byte)(0x20 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 3
        /// </summary>
        [Browsable("Utente 3 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword3
        {
            get
            {
                // User 3's password occupies bytes 34-37.
                int index = 34;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 34;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 34;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 3
        /// </summary>
        [Browsable("Utente 3 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level3
        {
            get { return (SecurityLevels)(Configuration[38] & 0x0F); }
            // Stores 0x30 | level. The default Maintainer gives 0x31.
            set { Configuration[38] = (byte)(0x30 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 4
        /// </summary>
        [Browsable("Utente 4 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword4
        {
            get
            {
                // User 4's password occupies bytes 39-42.
                int index = 39;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 39;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 39;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 4
        /// </summary>
        [Browsable("Utente 4 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level4
        {
            get { return (SecurityLevels)(Configuration[43] & 0x0F); }
            // Stores 0x40 | level. The default Maintainer gives 0x41.
            set { Configuration[43] = (byte)(0x40 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 5
        /// </summary>
        [Browsable("Utente 5 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword5
        {
            get
            {
                // User 5's password occupies bytes 44-47.
                int index = 44;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 44;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 44;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 5
        /// </summary>
        [Browsable("Utente 5 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level5
        {
            get { return (SecurityLevels)(Configuration[48] & 0x0F); }
            // Stores 0x50 | level. The default Maintainer gives 0x51.
            set { Configuration[48] = (byte)(0x50 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 6
        /// </summary>
        [Browsable("Utente 6 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword6
        {
            get
            {
                // User 6's password occupies bytes 49-52.
                int index = 49;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 49;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 49;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 6
        /// </summary>
        [Browsable("Utente 6 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level6
        {
            get { return (SecurityLevels)(Configuration[53] & 0x0F); }
            // Stores 0x60 | level. The default Maintainer gives 0x61.
            set { Configuration[53] = (byte)(0x60 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 7
        /// </summary>
        [Browsable("Utente 7 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword7
        {
            get
            {
                // User 7's password occupies bytes 54-57.
                int index = 54;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 54;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 54;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 7
        /// </summary>
        [Browsable("Utente 7 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level7
        {
            get { return (SecurityLevels)(Configuration[58] & 0x0F); }
            // Stores 0x70 | level. The default PlantAdmin (2) gives 0x72.
            set { Configuration[58] = (byte)(0x70 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Password utente 8
        /// </summary>
        [Browsable("Utente 8 - Password", "Password dell'utente 4 caratteri al massimo", "Sicurezza")]
        public string UserPassword8
        {
            get
            {
                // User 8's password occupies bytes 59-62, the last password slot in the 64-byte
                // block.
                int index = 59;
                return (new String(new char[] { (char)Configuration[index], (char)Configuration[index + 1], (char)Configuration[index + 2], (char)Configuration[index + 3] },
                                0, 4));
            }
            set
            {
                string tstring = value.ToUpper().PadRight(4, ' ');
                byte index = 59;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                Configuration[index++] = 32;
                index = 59;
                if (tstring[0] >= '0' && tstring[0] <= 'Z') Configuration[index + 0] = (byte)tstring[0];
                if (tstring[1] >= '0' && tstring[1] <= 'Z') Configuration[index + 1] = (byte)tstring[1];
                if (tstring[2] >= '0' && tstring[2] <= 'Z') Configuration[index + 2] = (byte)tstring[2];
                if (tstring[3] >= '0' && tstring[3] <= 'Z') Configuration[index + 3] = (byte)tstring[3];
            }
        }

        /// <summary>
        /// Livello utente 8
        /// </summary>
        [Browsable("Utente 8 - Livello", "Livello dell'utente", "Sicurezza")]
        public SecurityLevels Level8
        {
            get { return (SecurityLevels)(Configuration[63] & 0x0F); }
            // Stores 0x80 | level, so the default Admin (3) gives 0x83. Because the user number is
            // 8, the top bit of byte 63 is always set once this setter has run.
            set { Configuration[63] = (byte)(0x80 | ((byte)value & 0x0F)); }
        }

        /// <summary>
        /// Costruttore pannello operatore
        /// </summary>
        public OperatorPanel()
        {
            //Dimensiono l'array alla lunghezza di dove sono memorizzate le informazioni
            Configuration = new byte[64];
            //Di default gli utenti sono 3
            Users = 3;
            //Imposto quella di default
            SetDefaultConfiguration();
            //Radice del menù da compilare
            RootToDownload = new GroupNode();


            // Order matters here. Configuration has to be 64 bytes before SetDefaultConfiguration
            // runs, because the properties it sets index up to byte 63. Root has to exist before
            // FirstLevelPage is assigned, because that setter does nothing while Root is null. The
            // explicit ITEMLIST on the next line writes the same value FirstLevelPage = false
            // already stored.
            Root = new GroupNode();
            FirstLevelPage = false; 
            Root.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            //Nome di default
            Name = "Panel";
            // An empty string rather than null, as with the reserved strings below.
            Remark = "";
            //Configuro lo scarico
            ConfigurationDownload = false;
            // Download defaults: strings, EUs and menu on, configuration and bitmap off.
            StringsDownload = true;
            EUsDownload = true;
            MenuDownload = true;
            BitmapDownload = false;
            //
            ReservedString1 = "";
            // Every reserved string starts as an empty string rather than null.
            ReservedString2 = "";
            ReservedString3 = "";
            ReservedString4 = "";
            ReservedString5 = "";
            //
            PONOFFBands = 2;
        }

        /// <summary>
        /// Imposta la configurazione di default
        /// </summary>
        public void SetDefaultConfiguration()
        {
            // Only assigns values and never resizes Configuration, so it can be run again on an
            // existing panel to restore every field it touches. Anything outside the list below
            // keeps its current value.
            SyncroPanelStrings = true;
            SyncroAccessRights = true;
            SyncroFormats = true;
            SyncroRanges = true;
            SyncroFormulas = true;
            SyncroPositions = true;
            SyncroRemarks = true;
            LinkToProject = true;
            SyncroExport = true;
            //
            Code = 253;
            // Each flag-byte bit is written explicitly, so the result does not depend on what the
            // byte held before.
            BuzzerOn = true;
            // Polling is cleared here and set again further down. The later assignment wins, and
            // because enabling Polling forces Master on, the flag byte ends up as 0x47 (bits 0, 1,
            // 2 and 6).
            Polling = false;
            ClockServer = false;
            ScreenSaver = false;
            BackLight = true;
            BlinkBackLight = false;
            EnableSecurity = false;
            //
            StartPollingCode1 = 1;
            EndPollingCode1 = 1;
            // Master is set explicitly as well, even though the Polling assignment that follows
            // would turn it on anyway.
            Master = true;
            Polling = true;
            RootAddress = 0x0100;
            EUsAddress = 0xe000;
            ScreenSaverNodeAddress = 0x0100;
            // Stored as three bytes (0x44, 0x01, 0x0B on a little-endian host). Byte 17, written
            // on the next lines, is not overwritten by this.
            AlarmStartAddress = 0x0b0144;
            // Above the minimum of 5 enforced by the setter, so it is stored unchanged.
            DelayAlarm = 80;
            AlarmsBytes = 8;
            Duty = 200;
            CyclicMenu = true;
            Users = 3;
            // The default passwords are all digits, so they pass the '0'-'Z' filter and are stored
            // unchanged. Each user's level is written after the password, into the fifth byte of
            // that user's slot.
            DeveloperPassword = "0000";
            WriteProtection = 0xA4;
            UserPassword1 = "1111";
            Level1 = SecurityLevels.Maintainer;
            UserPassword2 = "2222";
            Level2 = SecurityLevels.Maintainer;
            UserPassword3 = "3333";
            Level3 = SecurityLevels.Maintainer;
            UserPassword4 = "4444";
            Level4 = SecurityLevels.Maintainer;
            UserPassword5 = "5555";
            Level5 = SecurityLevels.Maintainer;
            UserPassword6 = "6666";
            Level6 = SecurityLevels.Maintainer;
            UserPassword7 = "7777";
            // Users 1-6 get Maintainer, user 7 PlantAdmin and user 8 Admin. With Users = 3, only
            // the first three of these are exported by GenerateSecurityNode.
            Level7 = SecurityLevels.PlantAdmin;
            UserPassword8 = "8888";
            Level8 = SecurityLevels.Admin;
        }

        /// <summary>
        /// Crea tutte le EUS
        /// </summary>
        public static ArrayList CreatePanelEUs(OperatorPanel panel)
        {
            try
            {
                // The fixed EUs get UniqueCode 0 to 7 in the order they are added, so for these
                // eight the list index equals the code.
                ArrayList list = new ArrayList();
                PanelEUBinary bineu = new PanelEUBinary();
                bineu.UniqueCode = 0;
                bineu.MinValue = 0;
                // Codes 0 to 4 are numeric, base 10, zero-padded, and wrap around (Cyclic) instead
                // of stopping at an end. They differ only in range: 0-59, 0-23, 1-31, 1-12 and
                // 0-99.
                bineu.MaxValue = 59;
                bineu.Increment = 1;
                bineu.Cyclic = true;
                bineu.Base = 10;
                bineu.Padding = true;
                bineu.Type = RalroVio.Controls.Pin.Types.BINARY;
                bineu.ModifyByReset = false;
                bineu.RightAlign = false;
                list.Add(bineu);

                bineu = new PanelEUBinary();
                bineu.UniqueCode = 1;
                bineu.MinValue = 0;
                bineu.MaxValue = 23;
                bineu.Increment = 1;
                bineu.Base = 10;
                bineu.Cyclic = true;
                bineu.Padding = true;
                bineu.Type = RalroVio.Controls.Pin.Types.BINARY;
                bineu.ModifyByReset = false;
                bineu.RightAlign = false;
                list.Add(bineu);

                bineu = new PanelEUBinary();
                bineu.UniqueCode = 2;
                bineu.MinValue = 1;
                bineu.MaxValue = 31;
                bineu.Cyclic = true;
                bineu.Increment = 1;
                bineu.Base = 10;
                bineu.Padding = true;
                bineu.Type = RalroVio.Controls.Pin.Types.BINARY;
                bineu.ModifyByReset = false;
                bineu.RightAlign = false;
                list.Add(bineu);

                bineu = new PanelEUBinary();
                bineu.UniqueCode = 3;
                bineu.MinValue = 1;
                bineu.MaxValue = 12;
                bineu.Increment = 1;
                bineu.Cyclic = true;
                bineu.Base = 10;
                bineu.Padding = true;
                bineu.Type = RalroVio.Controls.Pin.Types.BINARY;
                bineu.ModifyByReset = false;
                bineu.RightAlign = false;
                list.Add(bineu);

                bineu = new PanelEUBinary();
                bineu.UniqueCode = 4;
                bineu.MinValue = 0;
                bineu.Cyclic = true;
                bineu.MaxValue = 99;
                bineu.Increment = 1;
                bineu.Base = 10;
                bineu.Padding = true;
                bineu.Type = RalroVio.Controls.Pin.Types.BINARY;
                bineu.ModifyByReset = false;
                bineu.RightAlign = false;
                list.Add(bineu);

                // Code 5 is an enumeration of seven labels, indexed from MinValue 1 to MaxValue 7.
                // Unlike the numeric EUs, it is right-aligned.
                PanelEUEnum eneu = new PanelEUEnum();
                eneu.UniqueCode = 5;
                eneu.MinValue = 1;
                eneu.Cyclic = true;
                eneu.MaxValue = 7;
                eneu.ModifyByReset = false;
                eneu.EnumStrings.Add("Lu");
                eneu.EnumStrings.Add("Ma");
                eneu.EnumStrings.Add("Me");
                eneu.EnumStrings.Add("Gi");
                eneu.EnumStrings.Add("Ve");
                eneu.EnumStrings.Add("Sa");
                eneu.EnumStrings.Add("Do");
                eneu.RightAlign = true;
                list.Add(eneu);


                // Codes 6 and 7 are date-time EUs with the same FormatType and differ only in
                // StringType. GenerateSecurityNode points its access-log entries at code 6.
                PanelEUDateTime dteu = new PanelEUDateTime();
                dteu.UniqueCode = 6;
                dteu.FormatType = PanelEUDateTime.FormatTypes.ssmmhhGGMMYY;
                dteu.StringType = PanelEUDateTime.StringTypes.GGMMYYhhmmss;
                list.Add(dteu);

                dteu = new PanelEUDateTime();
                dteu.UniqueCode = 7;
                dteu.FormatType = PanelEUDateTime.FormatTypes.ssmmhhGGMMYY;
                dteu.StringType = PanelEUDateTime.StringTypes.GGMMYYhhmm;
                list.Add(dteu);
                // EUs collected from RootToDownload are appended after the fixed eight, through
                // the same list passed by reference.
                PanelEU.RecursiveCreatePanelEUs(panel.RootToDownload, ref list);
                // Any exception raised while building the list is replaced by an
                // ApplicationException with the text "EU Error", and the original exception is not
                // attached to it.
                return list;
            }
            catch { throw new ApplicationException("EU Error"); }
        }
        /// <summary>
        /// Every member has an explicit number (0-3), so a member's value does not depend on its
        /// position in the list.
        /// </summary>
        public enum Protocols
        {
            INTERNAL = 0,
            EZ80 = 1,
            MODULO = 2,
            MODBUS = 3
        }
        /// <summary>
        /// Byte-based, with values 0-4 that fit the low nibble used by the Level properties. The
        /// Description attributes hold the display names.
        /// </summary>
        public enum SecurityLevels : byte
        {
            [System.ComponentModel.Description("Ospite")]
            Guest = 0,
            [System.ComponentModel.Description("Manutentore")]
            Maintainer = 1,
            [System.ComponentModel.Description("Gestore Impianto")]
            PlantAdmin = 2,
            [System.ComponentModel.Description("Amministratore")]
            Admin = 3,
            [System.ComponentModel.Description("Sviluppatore")]
            Developer = 4
        }
        /// <summary>
        /// Calcola il crc del pannello da scrivere
        /// </summary>
        public void CalcCRC()
        {
            // Modbus CRC16 over bytes 0-21: the flag byte, panel code, addresses, duty, polling
            // and alarm settings, and the developer password. The user slots from byte 24 onward
            // are not covered. Any change to bytes 0-21 makes the stored CRC stale until this
            // method runs again.
            var crc = LorleLor.Protocols.Modbus.CRC16(Configuration,22);
            // GetBytes follows host byte order, so on a little-endian host the low CRC byte goes
            // to index 22 and the high byte to index 23.
            var b= BitConverter.GetBytes(crc);
            Configuration[22] = b[0];
            Configuration[23] = b[1];
        }

        /// <summary>
        /// Merge del menù dell'operatore
        /// </summary>
        public void Merge(BaseNode root)
        {
            //Conteggio nodi analizzati
            int total = 0;
            // AnalyzedNodes is taken from RootToDownload before any merging happens.
            RootToDownload.TotalChilds(ref total,true);
            AnalyzedNodes = total;
            // Only SyncronizedNodes is reset here. AddedNodes and UserNodes are static and keep
            // growing across calls and across every OperatorPanel instance.
            SyncronizedNodes = 0;
            //Clono solo la root
            this.Root = root.Clone() as GroupNode;
            //Chiamo la merge ricorsiva
            MergeRecursiveFlat2(Root, RootToDownload);
        }


        /// <summary>
        /// Merge ricorsiva del menù dell'operatore
        /// </summary>
        private void MergeRecursive(BaseNode tree1, BaseNode tree2)
        {
            // Two nodes match if they share a nonzero ID, or if both IDs are zero and the names
            // are equal. The inner loop does not stop at the first match, so every matching node
            // in tree2 is visited, and a pair is merged one level deeper only when both sides have
            // children.
            bool founded = false;
            //Passo tutti i nodi sul menù di sinistro
            foreach (BaseNode item in tree1.Nodes)
            {
                //Reset trovato
                founded = false;
                //Verifico se esiste un nodo sul secondo albero con lo stesso codice
                foreach (BaseNode item2 in tree2.Nodes)
                    //Se sono == ed hanno un ID diverso da 0
                    if ((item.ID == item2.ID && item.ID != 0) ||
                        //oppure sono == ed hanno ID a 0
                        (item.ID == 0 && item2.ID == 0 && item.Name == item2.Name))
                    {
                        // Marks the node as found even when the pair is not descended into, so it
                        // is not copied again below.
                        founded = true;
                        //Sono entrambi dei gruppi allora rimango al  livello inferiore
                        if (item.Nodes.Count > 0 && item2.Nodes.Count > 0)
                            MergeRecursive(item, item2);
                    }
                //Se non l'ho trovato lo aggiungo
                if (!founded)
                {
                    // An unmatched node from tree1 is copied into tree2 as a clone, so later edits
                    // to tree1 do not reach the copy. The count starts at 1 for the node itself,
                    // TotalChilds adds its descendants to it, and the sum goes into AddedNodes.
                    tree2.AddNode((BaseNode)item.Clone());
                    int total = 1;
                    item.TotalChilds(ref total,false);
                    AddedNodes += total;
                }
            }
        }

        /// <summary>
        /// Merge Flat2
        /// </summary>
        /// <param name="newtree">albero sorgente sinistro</param>
        /// <param name="desttree">albero destinazione destro</param>
        private void MergeRecursiveFlat2(BaseNode newtree, BaseNode desttree)
        {
            //Tabella di hash temporanea
            LorleLor.Collections.MultiHashTable desthash = new LorleLor.Collections.MultiHashTable();
            // Both trees are flattened into tables that map an ID to a list of nodes, because the
            // same ID can occur more than once in a tree.
            LorleLor.Collections.MultiHashTable srchash = new LorleLor.Collections.MultiHashTable();
            //Chiamo la ricerca
            RecursiveFlat2(newtree, ref srchash);
            // Keys come back as object and are unboxed to long below. That unboxing only succeeds
            // if the IDs were stored as long.
            RecursiveFlat2(desttree, ref desthash);
            //Passo tutti i nodi sorgenti
            foreach (var destkey in desthash.Keys)
            {
                    //Conversione a lungo
                    var idobj = (long)destkey;
                    //Se il mio id è diverso da -1
                    if (idobj != -1L)
                    {
                        // Keys -1 and 0 are skipped. Zero never gets in, because the flatteners
                        // only add nonzero IDs, while nodes with ID -1 are in the table but are
                        // never linked here.
                        if (idobj != 0L)
                        {
                            //Se esiste nella tabella di origine
                            if (srchash.ContainsKey(destkey))
                            {
                                // Only the first source node with the ID is used, and every
                                // destination node sharing that ID is linked to that same source.
                                BaseNode src = (BaseNode)srchash[destkey][0];
                                foreach (BaseNode dest in desthash[destkey])
                                {
                                    // Destination nodes that do not ask to be synchronized, or are
                                    // already synchronized, are skipped. A node is therefore
                                    // linked only once, even if Merge runs again on the same tree.
                                    if (dest.Syncronize && !dest.Syncronized)
                                    {
                                        SyncronizedNodes++;
                                        // The flag and the link are set before SyncroAddress runs,
                                        // so that call sees the node already linked to src.
                                        dest.Syncronized = true;
                                        dest.SyncronizedNode = src;
                                        dest.SyncroAddress(src, this);
                                    }
                                }
                            }
                        }
                       
                    }
            }
        }
        /// <summary>
        /// Flattens a tree into a table keyed by node ID. Nodes with ID 0 are left out, and leaves
        /// with ID -1 are counted in the static UserNodes.
        /// </summary>
        private void RecursiveFlat2(BaseNode node, ref LorleLor.Collections.MultiHashTable flat)
        {
            // A node with children is added under its own ID first, if that ID is nonzero.
            if (node.Nodes.Count > 0)
            {
                //Inserisco il nodo solo se ha ID diverso da 0
                if (node.ID != 0L)
                    flat.Add(node.ID, node);
                // Each child subtree is flattened by RecursiveFlat, which applies the same
                // inclusion and counting rules to every node below.
                foreach (BaseNode nd in node.Nodes)
                    RecursiveFlat(nd, ref flat);
            }
            else
            {
                //Inserisco il nodo
                if (node.ID != 0L)
                    flat.Add(node.ID, node);
                //Conto il numero di nodi sincronizzati da utente
                if(node.ID == -1L)
                    UserNodes++;
            }
        }

        /// <summary>
        /// Merge Flat
        /// </summary>
        /// <param name="newtree">albero sorgente sinistro</param>
        /// <param name="desttree">albero destinazione destro</param>
        private void MergeRecursiveFlat(BaseNode newtree, BaseNode desttree)
        {
            //Tabella di hash temporanea
            LorleLor.Collections.MultiHashTable desthash = new LorleLor.Collections.MultiHashTable();
            // Unlike MergeRecursiveFlat2, no key is skipped, so nodes with ID -1 are linked too.
            LorleLor.Collections.MultiHashTable srchash = new LorleLor.Collections.MultiHashTable();
            //Chiamo la ricerca
            RecursiveFlat(newtree, ref srchash);
            RecursiveFlat(desttree, ref desthash);
            //Passo tutti i nodi sorgenti
            foreach (var destkey in desthash.Keys)
            {
                //Se esiste nella tabella di origine
                if (srchash.ContainsKey(destkey))
                {
                    // As in the other variant, the first source node with the ID serves every
                    // destination node that has the same key.
                    BaseNode src = (BaseNode)srchash[destkey][0];
                    foreach (BaseNode dest in desthash[destkey])
                    {
                        if (dest.Syncronize && !dest.Syncronized)
                        {
                            SyncronizedNodes++;
                            // Here Syncro runs before SyncronizedNode and the flag are set, the
                            // reverse of the order in MergeRecursiveFlat2.
                            dest.Syncro(src, this);
                            dest.SyncronizedNode = src;
                            dest.Syncronized = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Ricorsiva per il flat merge
        /// </summary>
        /// <param name="node">Corrente passato per valore</param>
        /// <param name="flat">Albero flat di ricerca</param>
        private void RecursiveFlat(BaseNode node, ref LorleLor.Collections.MultiHashTable flat)
        {
            // Groups and leaves are both added when their ID is nonzero. The only difference is
            // that the -1 count applies to leaves, so a group with ID -1 is added to the table but
            // not counted.
            if (node.Nodes.Count > 0)
            {
                //Inserisco il nodo solo se ha ID diverso da 0
                if (node.ID != 0)
                    flat.Add(node.ID, node);
                // Recursion reaches every descendant, so the table covers the whole subtree and
                // not just one level.
                foreach (BaseNode nd in node.Nodes)
                    RecursiveFlat(nd, ref flat);
            }
            else
            {
                //Inserisco il nodo
                if (node.ID != 0)
                    flat.Add(node.ID, node);
                //Conto il numero di nodi sincronizzati da utente
                if (node.ID == -1)
                    UserNodes++;
            }
        }

        /// <summary>
        /// Clona questo pannello
        /// </summary>
        public virtual object Clone()
        {
            //Attraverso la serializzazione
            MemoryStream stream = new MemoryStream();
            //Serializzatore
            BinarySerializer serial = new BinarySerializer();
            //Serializzo
            serial.Serialize(stream, this);
            //Resetto posizione    
            stream.Position = 0;
            //Deserializzo
            OperatorPanel newpan = (OperatorPanel)serial.Deserialize(stream);
            //Chiudo lo stream
            stream.Close();
            //Ritorno l'oggetto clonato
            return newpan;
        }
        /// <summary>
        /// Completamento deserializzazione dei nodi
        /// </summary>
        /// <param name="root"></param>
        internal void CompleteDeserialize(BaseNode root)
        {
            // Rebuilds the Parent links top-down: each child is pointed at the node it sits under,
            // and then its own children are handled. Every descendant of the given root gets a
            // Parent, while the root's own Parent is left untouched.
            foreach (BaseNode item in root.Nodes)
            {
                item.Parent = root;
                CompleteDeserialize(item);
            }
        }

        /// <summary>
        /// Completamento deserializzazione dei nodi parzialmente
        /// </summary>
        /// <param name="root"></param>
        internal void CompleteDeserialize2(BaseNode root)
        {
            // Performs the same walk as CompleteDeserialize, setting Parent on every descendant of
            // root.
            foreach (BaseNode item in root.Nodes)
            {
                item.Parent = root;
                CompleteDeserialize2(item);
            }
        }

        /// <summary>
        /// Genera il nodo della sicurezza
        /// </summary>
        /// <param name="group"></param>
        internal void GenerateSecurityNode(ref GroupNode group)
        {
            // Used only for the access-log addresses built after the user loop.
            int address;
            // Exactly eight user groups are always built. Users only decides which of them are
            // exported: with Users = 3, groups 4-8 and their password nodes get Export = false.
            for (int i = 1; i <= 8; i++)
            {
                //Creo il nodo gruppo
                GroupNode utnode = new GroupNode("Utente " + i.ToString());
                // Each user group shows its content as pages.
                utnode.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
                    
                //Verifico se in esportazione
                if (i > Users)
                    utnode.Export = false;
                //Imposto il codice speciale
                BaseNode.Panel_SetPLCCode(ref utnode.ID, 9999998);
                // IDs are built from PLC code 9999998, block 1 and sub-code i, so each user group
                // gets a distinct nonzero ID. Password nodes use block 2 and access-log entries
                // block 5 under the same PLC code.
                BaseNode.Panel_SetBlockCode(ref utnode.ID, 1);
                BaseNode.Panel_SetSubCode(ref utnode.ID, (byte)i);
                group.AddNode(utnode);

                //Impostazione accessi
                utnode.User = (byte)i;
                // The user group itself gets access level 2. The password node inside takes its
                // level from that user's Configuration slot instead.
                utnode.AccessLevel = 2;
                //Nell'utente inserisco la password
                VariablesNode passwordnode = new VariablesNode();
                //Imposto il codice speciale
                BaseNode.Panel_SetPLCCode(ref passwordnode.ID, 9999998);
                BaseNode.Panel_SetBlockCode(ref passwordnode.ID, 2);
                BaseNode.Panel_SetSubCode(ref passwordnode.ID, (byte)i);
                //Verifico se in esportazione
                if (i > Users)
                    passwordnode.Export = false;
                //Imposto la stringa di password
                passwordnode.String = "Password:";

                // GetLevel(i) reads the level byte of user i, so changing Level3 changes the
                // AccessLevel given to user 3's password node the next time this method runs.
                passwordnode.User = (byte)i;
                //Imposto il livello di sicurezza che le password devono avere
                passwordnode.AccessLevel = GetLevel(i);

                // Four one-byte writable variables, one for each password character.
                for (int j = 0; j < 4; j++)
                {
                    //Creo le variabili interne
                    PanelVariable passport = new PanelVariable();
                    passport.Code = 0;
                    // The address stride is 5 per user, matching the four password characters plus
                    // one level byte in each Configuration slot. User 1 uses 65560-65563, and user
                    // 3, character 0, is 65560 + 0 + 10 = 65570.
                    passport.Address = ADDRESS_USER1 + j + 5*(i-1);

                    passport.Len = 1;
                    passport.Type = RalroVio.Controls.Pin.Types.BINARY;
                    // 48 to 122 are the ASCII codes of '0' to 'z', and CyclicMode wraps past
                    // either end.
                    passport.MinValue = 48;
                    passport.MaxValue = 122;
                    passport.CyclicMode = true;
                    passport.BinaryFormat = true;
                    passport.AccessRights = HMI.AccessRights.WRITEABLE;
                    passport.Base = 255;
                    //Caratteri 10-11-12-13
                    passport.StartData = 10 + j;

                    // The characters sit at columns 10-13 (StartData 10 + j), right after the
                    // 9-character label "Password:" and one blank.
                    passwordnode.Variables.Add(passport);

                }
                // The password node is attached to its user group only after its four variables
                // are filled.
                utnode.AddNode(passwordnode);
            }
            //Conteggio
            address = 0xA00000;

            //Creo il nodo di storico accessi
            GroupNode storic = new GroupNode("Storico Accessi");
            // The access-log group has level 0, while each entry inside it is given level 2.
            storic.AccessLevel = 0;
            group.AddNode(storic);
            //Creo i nodi storici
            for (int j = 1; j <= 5; j++)
            {
                // Five log entries, each taking 7 bytes starting at 0xA00000: one byte for the
                // user number followed by six bytes read through EU code 6.
                VariablesNode eventnode = new VariablesNode();
                eventnode.String = "U:";
                eventnode.AccessLevel = 2;
                //Imposto il codice speciale
                BaseNode.Panel_SetPLCCode(ref eventnode.ID, 9999998);
                BaseNode.Panel_SetBlockCode(ref eventnode.ID, 5);
                BaseNode.Panel_SetSubCode(ref eventnode.ID, (byte)j);
                //Creo la variabile numero di utente
                PanelVariable userpv = new PanelVariable();
                userpv.AccessRights = HMI.AccessRights.READABLE;
                //Creo la variabile stringa utente
                PanelVariable userpvs = new PanelVariable();
                //Aggiungo le variabili private
                eventnode.Variables.Add(userpv);
                eventnode.Variables.Add(userpvs);
                //Numero utente
                userpv.Address = address + 0;
                // The user number is drawn at column 3, after "U:" and a blank, with range 0-9 and
                // shown in base 16.
                userpv.StartData = 3;
                userpv.EnterMode = false;
                userpv.ModifyByReset = true;
                userpv.BinaryFormat = true;
                userpv.MinValue = 0;
                userpv.Type = RalroVio.Controls.Pin.Types.BINARY;
                userpv.MaxValue = 9;
                userpv.Base = 16;
                //Stringa utente
                userpvs.AccessRights = HMI.AccessRights.READABLE;
                // The six bytes after the user number are shown through EU code 6, the first
                // date-time EU built in CreatePanelEUs, starting at column 6.
                userpvs.Address = address + 1;
                userpvs.StartData = 6;
                userpvs.Len = 6;
                userpvs.Type = RalroVio.Controls.Pin.Types.EUS;
                userpvs.EUCode = 6;
                //Nodo successivo
                address += 7;
                // With the 7-byte step, entry 1 uses 0xA00000-0xA00006 and entry 5 starts at
                // 0xA0001C.
                storic.AddNode(eventnode);
            }
        }
       

        /// <summary>
        /// Restituisce la stringa di accesso
        /// </summary>
        /// <param name="user">Utente di riferimento</param>
        /// <returns></returns>
        private string GetLevelString(int user)
        {
            // Labels come from the user's stored level: 0-3 map to fixed names, and Developer (4)
            // or any other value falls back to "Utente n". For example, user 5 at level 4 gives
            // "Utente 5".
            int level = GetLevel(user);
            if (level == 0) return "Ospite";
            if (level == 1) return "Manutentore";
            if (level == 2) return "Gestore Impianto";
            if (level == 3) return "Amministratore";
            return "Utente " + user.ToString();
        }
        /// <summary>
        /// Restituisce il livello di sicurezza
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        private byte GetLevel(int user)
        {
            // User numbers outside 1-8 return 0, the Guest value.
            byte level = 0;
            if (user == 1) level = (byte)Level1;
            if (user == 2) level = (byte)Level2;
            if (user == 3) level = (byte)Level3;
            if (user == 4) level = (byte)Level4;
            if (user == 5) level = (byte)Level5;
            if (user == 6) level = (byte)Level6;
            if (user == 7) level = (byte)Level7;
            if (user == 8) level = (byte)Level8;
            return level;
        }

        /// <summary>
        /// Restituisce il livello di sicurezza successivo
        /// </summary>
        /// <param name="user"></param>
        /// <returns></returns>
        private byte GetNextLevel(int user)
        {
            // Adds one unless the level is already 8 or more. For example, Maintainer (1) gives 2.
            byte level = GetLevel(user);
            if (level < 8) level++;
            return level;
        }
        /// <summary>
        /// Genera il nodo della diagnostica
        /// </summary>
        /// <param name="group"></param>
        internal void GenerateDiagnosticNode(ref GroupNode group)
        {
            //Nodo variabili
            VariablesNode vars = null;
            //Passo di esportabilita
            string passtr;
            //Creo le variabili interne
            PanelVariable menucount = null;
            PanelVariable value;
            //
            GroupNode diagnosticoff = new GroupNode("DDC Monitor");
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref diagnosticoff.ID, 9999999);
            // The "DDC Monitor" group ID is PLC code 9999999, block 1, sub-code 2. The same block
            // and sub-code are also given to the user-level row built below.
            BaseNode.Panel_SetBlockCode(ref diagnosticoff.ID, 1);
            BaseNode.Panel_SetSubCode(ref diagnosticoff.ID, 2);

            //Stato di comunicazione
            vars = new VariablesNode();
            menucount = new PanelVariable();
            vars.Variables.Add(menucount);
            vars.AccessLevel = 9;
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 1);
            //Variabili
            menucount.Code = 0;
            // Shows bit 1 of ADDRESS_MASTERSLAVE, the same bit number as BIT_MASTERSLAVE, as the
            // text MASTER or SLAVE.
            menucount.Address = ADDRESS_MASTERSLAVE;
            menucount.Len = 1;
            menucount.Bit = 1;
            menucount.OneText = "MASTER";
            menucount.ZeroText = "SLAVE";
            menucount.AccessRights = HMI.AccessRights.READABLE;
            menucount.Type = RalroVio.Controls.Pin.Types.BIT;
            vars.Name = "Comunicazione";
            //Non resetta
            menucount.ModifyByReset = false;
            // Nodes are added to the caller's group in creation order: communication state, user
            // level, panel code, polling range, and finally the DDC Monitor group.
            group.AddNode(vars);
            //Imposto il nome
            vars.Remark = vars.Name;
            vars.String = "Comunicazione";
            passtr = menucount.GetStandardEUDisplayString(menucount.Type);
            // Right-aligns the value in a 24-column row: StartData is 24 minus the width of the
            // standard display string. For example, a 6-character string starts at column 18.
            menucount.StartData = 24 - passtr.Length;

            //Livello utente
            vars = new VariablesNode();
            menucount = new PanelVariable();
            vars.Variables.Add(menucount);
            vars.AccessLevel = 0;
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 2);
            //Variabili
            menucount.Code = 0;
            // Read-only byte shown as two hex digits (0-FF), right-aligned with the same 24-column
            // formula.
            menucount.Address = 615;
            menucount.Len = 1;
            menucount.Bit = 0;
            menucount.AccessRights = HMI.AccessRights.READABLE;
            menucount.Type = RalroVio.Controls.Pin.Types.BINARY;
            menucount.BinaryFormat = true;
            menucount.Base = 16;
            menucount.MinValue = 0;
            menucount.MaxValue = 255;
            vars.Name = "Codice";
            //Non resetta
            menucount.ModifyByReset = false;
            group.AddNode(vars);
            //Imposto il nome
            vars.Remark = vars.Name;
            vars.String = "Utente Livello";
            passtr = menucount.GetStandardEUDisplayString(menucount.Type);
            menucount.StartData = 24 - passtr.Length;


            //Codice pannello
            vars = new VariablesNode();
            menucount = new PanelVariable();
            vars.Variables.Add(menucount);
            vars.AccessLevel = 0;
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 5);
            //Variabili
            menucount.Code = 0;
            // Reads ADDRESS_CODE as a read-only hex byte, placed with the same right-alignment
            // formula.
            menucount.Address = ADDRESS_CODE;
            menucount.Len = 1;
            menucount.Bit = 0;
            menucount.AccessRights = HMI.AccessRights.READABLE;
            menucount.Type = RalroVio.Controls.Pin.Types.BINARY;
            menucount.BinaryFormat = true;
            menucount.Base = 16;
            menucount.MinValue = 0;
            menucount.MaxValue = 255;
            vars.Name = "Codice";
            //Non resetta
            menucount.ModifyByReset = false;
            group.AddNode(vars);
            //Imposto il nome
            vars.Remark = vars.Name;
            vars.String = "Codice Pannello";
            passtr = menucount.GetStandardEUDisplayString(menucount.Type);
            menucount.StartData = 24 - passtr.Length;

            //Codice di polling
            vars = new VariablesNode();
            menucount = new PanelVariable();
            var menucount2 = new PanelVariable();

            vars.Variables.Add(menucount);
            vars.Variables.Add(menucount2);
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 6);
            //Variabili
            menucount.Code = menucount2.Code = 0;
            // Two values on one row: the start code from ADDRESS_POLLINGSTART and the end code
            // from ADDRESS_POLLINGEND. They are placed at fixed columns 12 and 17 rather than by
            // the right-alignment formula.
            menucount.Address = ADDRESS_POLLINGSTART;
            menucount2.Address = ADDRESS_POLLINGEND;
            menucount.Len = menucount2.Len = 1;
            menucount.Bit = menucount2.Bit = 0;
            menucount.AccessRights = menucount2.AccessRights = HMI.AccessRights.READABLE;
            menucount.Type = menucount2.Type = RalroVio.Controls.Pin.Types.BINARY;
            menucount.BinaryFormat = menucount2.BinaryFormat = true;
            menucount.Base = menucount2.Base = 16;
            menucount.MinValue = menucount2.MinValue = 0;
            menucount.MaxValue = menucount2.MaxValue = 255;
            vars.Name = "Polling";
            //Non resetta
            menucount.ModifyByReset = menucount2.ModifyByReset = false;
            group.AddNode(vars);
            //Imposto il nome
            vars.Remark = vars.Name;
            vars.String = "Polling da    a ";
            menucount.StartData = 12;
            menucount2.StartData = 17;

            //Imposto la scheda di stato
            diagnosticoff.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            // The DDC Monitor group holds two rows: an editable code and address row, and a
            // read-only value row.
            vars = new VariablesNode();
            diagnosticoff.AddNode(vars);
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 3);
            vars.Name = "Monitor DDC";
            vars.Remark = vars.Name;
            vars.AccessLevel = 8;
            vars.String = "Code:   Address:        ";
            //Creo le variabili interne
            menucount = new PanelVariable();
            // The code byte at column 6 (0x350) is writable, hex, cyclic and marked EnterMode,
            // unlike the read-only rows above.
            menucount.StartData = 6;
            menucount.Code = 0;
            //Indirizzo 350h
            menucount.Address = 0x350;
            menucount.Len = 1;
            menucount.Bit = 0;
            menucount.AccessRights = HMI.AccessRights.WRITEABLE;
            menucount.Type = RalroVio.Controls.Pin.Types.BINARY;
            menucount.BinaryFormat = true;
            menucount.Base = 16;
            menucount.CyclicMode = true;
            menucount.EnterMode = true;
            menucount.MinValue = 0;
            menucount.MaxValue = 255;
            //Non resetta
            menucount.ModifyByReset = false;
            vars.Variables.Add(menucount);

            // Three address bytes, 0x351, 0x352 and 0x353, are placed at columns 21, 19 and 17.
            // StartData drops by 2 per step, so the byte at the lowest address is drawn rightmost.
            for (int i = 0; i < 3; i++)
            {
                //Creo le variabili interne
                menucount = new PanelVariable();
                menucount.StartData = 21 - i * 2;
                menucount.Code = 0;
                //Indirizzi 351h-352h-353h
                menucount.Address = 0x351 + i;
                menucount.Len = 1;
                menucount.Bit = 0;
                menucount.AccessRights = HMI.AccessRights.WRITEABLE;
                menucount.Type = RalroVio.Controls.Pin.Types.BINARY;
                menucount.BinaryFormat = true;
                menucount.Base = 16;
                menucount.MinValue = 0;
                menucount.MaxValue = 255;
                menucount.EnterMode = true;
                menucount.CyclicMode = true;
                //Non resetta
                menucount.ModifyByReset = false;
                vars.Variables.Add(menucount);
            }


            //Imposto la scheda di stato
            vars = new VariablesNode();
            diagnosticoff.AddNode(vars);
            //Imposto il codice speciale
            BaseNode.Panel_SetPLCCode(ref vars.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref vars.ID, 1);
            BaseNode.Panel_SetSubCode(ref vars.ID, 4);
            vars.Name = "Monitor DDC";
            vars.Remark = vars.Name;
            vars.AccessLevel = 8;
            vars.String = "Value:";
            //Creo le variabili interne
            value = new PanelVariable();
            // The value is read from address 0xC0 and drawn at column 7, after the "Value:" label.
            value.StartData = 7;
            value.Code = 1; // Codice interno
            //Indirizzo C0h
            value.Address = 0xC0;
            value.Len = 1;
            value.Bit = 0;
            value.AccessRights = HMI.AccessRights.READABLE;
            value.Type = RalroVio.Controls.Pin.Types.BINARY;
            value.BinaryFormat = true;
            value.Base = 16;
            value.MinValue = 0;
            value.MaxValue = 255;
            //Non resetta
            value.ModifyByReset = false;
            // The group is added to the caller's tree before this last variable is attached.
            // Because the row object is shared by reference, the variable still ends up inside the
            // added group.
            group.AddNode(diagnosticoff);
            vars.Variables.Add(value);
        }
        /// <summary>
        /// Genera nodo con versione del modulo sketch
        /// </summary>
        /// <returns></returns>
        internal BaseNode CreateModuloSketchVersionMenu()
        {
            GroupNode group3 = new GroupNode("Version");
            // A fixed nonzero ID, so the ID-based merge can match this node between the two trees.
            group3.ID = OperatorPanel.CONSTANT_GROUP_IDs_MODULOSKETCHVERSION;
            group3.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            // The text is "Ske Ver:" followed by the running application's ProductVersion.
            group3.String = "Ske Ver:" + System.Windows.Forms.Application.ProductVersion;
            group3.AccessLevel = 0;
            
            return group3;
        }

        /// <summary>
        /// Identificativi dei gruppi di versione
        /// </summary>
        public const long CONSTANT_GROUP_IDs_MODULOSKETCHVERSION = 1095501873152;
        /// <summary>
        /// The three version-node IDs are consecutive constants, one for each generated version
        /// node.
        /// </summary>
        public const long CONSTANT_GROUP_IDs_REBUILDVERSION = 1095501873153;
        public const long CONSTANT_GROUP_IDs_DOWNLOADDATE = 1095501873154;

        /// <summary>
        /// Genera nodo con versione del progetto da cui è stato generato
        /// </summary>
        /// <returns></returns>
        internal BaseNode CreateRebuildVersionMenu()
        {
            GroupNode group3 = new GroupNode("Version");
            group3.ID = OperatorPanel.CONSTANT_GROUP_IDs_REBUILDVERSION;
            group3.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            // The text is built once, from the current project's version at the moment of
            // generation.
            group3.String = "Prj Ver:" + App.CurrentProject.Version();
            group3.AccessLevel = 0;
            return group3;
        }

        /// <summary>
        /// Crea data scarico
        /// </summary>
        /// <returns></returns>
        internal BaseNode CreateDownloadDateMenu()
        {
            GroupNode group3 = new GroupNode("Version");
            group3.ID = OperatorPanel.CONSTANT_GROUP_IDs_DOWNLOADDATE;
            group3.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            // Uses local time, formatted with the current culture's short date and time patterns,
            // so the text varies with regional settings.
            var now = DateTime.Now;
            group3.String = "Upload:" + now.ToShortDateString() + " " + now.ToShortTimeString();
            group3.AccessLevel = 0;
            return group3;
        }



        /// <summary>
        /// Genera nodo con versione del pannello
        /// </summary>
        /// <returns></returns>
        internal BaseNode CreatePanelVersionMenu()
        {
            // Three read-only bytes, from ADDRESS_OSVERSION through ADDRESS_OSVERSION + 2, are
            // drawn at columns 9, 11 and 13. The first two range 0-9 and the third 0-255, all in
            // base 10 and right-aligned.
            VariablesNode group3 = new VariablesNode();
            PanelVariable v1 = new PanelVariable();
            PanelVariable v2 = new PanelVariable();
            PanelVariable v3 = new PanelVariable();
            group3.Variables.Add(v1);
            group3.Variables.Add(v2);
            group3.Variables.Add(v3);
            group3.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            group3.String = "OS  Ver: . .";
            // ID built from PLC code 9999999, block 1, sub-code 20, alongside the diagnostic
            // nodes.
            BaseNode.Panel_SetPLCCode(ref group3.ID, 9999999);
            BaseNode.Panel_SetBlockCode(ref group3.ID, 1);
            BaseNode.Panel_SetSubCode(ref group3.ID, 20);
            v1.Address = ADDRESS_OSVERSION;
            v2.Address = ADDRESS_OSVERSION + 1;
            v3.Address = ADDRESS_OSVERSION + 2;
            v1.Code = v2.Code = v3.Code = 0;
            v1.Len= v2.Len = v3.Len = 1;
            v1.Bit = v2.Bit = v3.Bit = 0;
            v1.AccessRights = v2.AccessRights = v3.AccessRights = HMI.AccessRights.READABLE;
            v1.Type = v2.Type = v3.Type = RalroVio.Controls.Pin.Types.BINARY;
            v1.Base = v2.Base = v3.Base = 10;
            v1.MinValue  = v2.MinValue = 0;
            v1.MaxValue = 9;
            v1.StartData = 9;
            v2.MinValue = 0;
            v2.MaxValue = 9;
            v2.StartData = 11;
            v3.MinValue = 0;
            v3.MaxValue = 255;
            v3.StartData = 13;
            v1.BinaryFormat = v2.BinaryFormat = v3.BinaryFormat = true;
            v1.RightAlign = v2.RightAlign = v3.RightAlign = true;
            return group3;
        }

        
        /// <summary>
        /// Dammi gli EUs di dowload
        /// </summary>
        /// <param name="eucode"></param>
        /// <returns></returns>
        internal PanelEU GetStandardEU(byte eucode)
        {
            // The EU list is built on the first call and cached in m_temporaryList. Later calls
            // reuse it, so EUs added to RootToDownload afterwards are not seen.
            if (m_temporaryList == null)
            {
                //Creo la lista di eu
                m_temporaryList = new ArrayList();
                // If CreatePanelEUs throws, this assignment never happens and the cache stays the
                // empty list created on the line above. Every later lookup then returns null
                // without rebuilding.
                m_temporaryList = PLCSketch.OperatorPanel.CreatePanelEUs(this);
            }
            //Cerco la corrispondenza con il codice
            foreach (PanelEU eu in m_temporaryList)
                if (eu.UniqueCode == eucode)
                    return eu;
            // Linear search by UniqueCode that returns null for a code not in the list. If several
            // EUs share a code, the first in list order wins, so the fixed codes 0-7 take
            // precedence over later entries with the same code.
            return null;
        }
        /// <summary>
        /// Per-instance cache of the list built by CreatePanelEUs, filled on the first
        /// GetStandardEU call.
        /// </summary>
        private ArrayList m_temporaryList;
    }
}
