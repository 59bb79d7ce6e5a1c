/*
 * Adds to the PLC class a default linker file writer, CPU-type and HMI block-code enumerations, an
 * ordering by Code, and two virtual hooks for subclasses. CreateDefaultLinkerFile writes a fixed
 * text file of semicolon comment lines and KEY=VALUE lines. These lay out the configuration block,
 * its buffers, the scheduler tables, the primitive module settings and the memory areas. Nothing
 * is computed: every address, size and module entry is a literal, so changing the layout means
 * editing the strings here. CompareTo lets collections of PLC objects be sorted by Code.
 */
using System;
using System.IO;

using LorleLor.Serialization;


namespace PLCSketch
{
  public partial class PLC : ICloneable,IComparable
  {

    /// <summary>
    /// Members take consecutive values from 0 in declaration order, so inserting one in the middle
    /// shifts the value of every member after it.
    /// </summary>
    public enum CPUTypes
    
    {
      CPU_001=0,
      CPU_1664,
      CPU_WCE,
      CPU_BECKHOFF,
      CPU_IO44,
      CPU_IN8,
      CPU_ADDA,
      CPU_AA44,
      CPU_DA1000,
      CPU_SOLO     
    }

    /// <summary>
    /// Every value is an explicit literal, so reordering members doesn't change them, unlike
    /// CPUTypes.
    /// </summary>
    public enum HMIBlockCodesMask
    {
      AI = 0x800000,
      AO = 0x800400,
      AOM = 0x800480,
      AOSW = 0x800580,
      DI = 0x800800,
      DO = 0x801000,
      DOM = 0x801080,
      DOSW = 0x801180,
      ALARMS = 0x801280,
      DIAGNOSTIC = 0x810000,
      CLOCK = 0x820000,
      ALARMSLOG = 0x840000,
      
    }

    /// <summary>
    /// Writes the whole default layout in one pass and ends with Flush and Close. Lines starting
    /// with ';' are comments in the output, and each setting is a KEY=VALUE pair whose value is hex
    /// digits with no prefix (e.g. 1FC00 or 0B). Blank lines and rule lines only separate sections.
    /// The Italian notes often name a related symbol in parentheses.
    /// </summary>
    public virtual void CreateDefaultLinkerFile(string path)
    {
      // FileMode.Create truncates an existing file at LinkerFilePath, so hand edits to that file
      // are lost each time this runs.
      FileStream FS = new FileStream(LinkerFilePath, FileMode.Create);
      StreamWriter W = new StreamWriter(FS);
      W.WriteLine(";=============================================================================");
      W.WriteLine(";PLC Sketch - DEFAULT LINKER FILE");
      W.WriteLine(";=============================================================================");
      W.WriteLine("");
      // Absolute start of the configuration block; the kernel, COM, flash, memory, DAC, ADC and
      // scheduler entries that follow are given as OFFSET and SIZE pairs.
      W.WriteLine(";Inizio del buffer di configurazione (FBConfig_Controller_Begin)");
      W.WriteLine("CONFIGURATION_BLOCK=1FC00");
      W.WriteLine("");
      // From KERNEL_OFFSET onward each buffer starts where the previous one ends: 00+40 puts COM1
      // at 40, 40+0B puts COM2 at 4B, and 4B+0B gives 56 for flash password protection. Changing
      // any SIZE means shifting every later offset in that chain.
      W.WriteLine(";==========================================================");
      W.WriteLine(";KERNEL");
      W.WriteLine(";Offset del buffer con indirizzo controller (FBC_Address_Controller)");
      W.WriteLine("KERNEL_OFFSET=00");
      W.WriteLine(";Lunghezza buffer con indirizzo controller  (FBC_Address_Controller_Size)");
      W.WriteLine("KERNEL_SIZE=40");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      W.WriteLine(";COMUNICAZIONE");
      W.WriteLine(";Offset del buffer di COM1 (FBC_UART0_Begin)");
      W.WriteLine("COM1_OFFSET=40");
      W.WriteLine(";Lunghezza del buffer di COM1 (FBC_UART0_Size)");
      W.WriteLine("COM1_SIZE=0B");
      W.WriteLine("");
      W.WriteLine(";Offset del buffer di COM2 (FBC_UART1_Begin)");
      W.WriteLine("COM2_OFFSET=4B");
      W.WriteLine(";Lunghezza del buffer di COM2 (FBC_UART1_Size)");
      W.WriteLine("COM2_SIZE=0B");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Data-exchange buffer, plus absolute addresses for the exchange configuration table and the
      // bus staging areas for DI, DO, AI and AO.
      W.WriteLine(";SCAMBIO DATI");
      W.WriteLine(";Offset del buffer (Com_Card_485_Setting)");
      W.WriteLine("EXCHANGEDATA_OFFSET=105");
      W.WriteLine(";Lunghezza buffer  (BC_Com_Card_485_Size+BC_Com_Card_I2C_Size)");
      W.WriteLine("EXCHANGEDATA_SIZE=5");
      W.WriteLine(";Area di allocazione tabella di configurazione scambi");
      W.WriteLine("EXCHANGEDATATABLE_ADDRESS=18800");
      W.WriteLine(";BUS");
      W.WriteLine(";Area di appoggio DI (BUFFER_DI1)");
      W.WriteLine("I2C_DI_UNPACKED_ADDRESS=2F558");
      W.WriteLine(";Area di appoggio DO (BUFFER_DO1)");
      W.WriteLine("I2C_DO_UNPACKED_ADDRESS=2F546");
      W.WriteLine(";Area di appoggio AI (BUFFER_AI1)");
      // Same address as AIBINAREAS_ADDRESS further down, so both keys name one location and must
      // change together to stay equal.
      W.WriteLine("I2C_AI_UNPACKED_ADDRESS=2F40F");
      W.WriteLine(";Area di appoggio AO (BUFFER_AO1)");
      W.WriteLine("I2C_AO_UNPACKED_ADDRESS=2F502");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Flash password, write and erase protection buffers continue the chain: 56+02=58, 58+1E=76
      // and 76+0A=80, where memory protection starts.
      W.WriteLine(";PROTEZIONE FLASH");
      W.WriteLine(";Offset del buffer protezione passwords FLASH (FBC_Flash_Prot_Begin)");
      W.WriteLine("FLASHPASSWORDPROTECTION_OFFSET=56");
      W.WriteLine(";Lunghezza buffer protezione passwords FLASH (FBC_Flash_Prot_Size)");
      W.WriteLine("FLASHPASSWORDPROTECTION_SIZE=02");
      W.WriteLine("");
      W.WriteLine(";Offset del buffer protezione FLASH in scrittura (FBC_Enable_WMF_Begin)");
      W.WriteLine("FLASHWRITEPROTECTION_OFFSET=58");
      W.WriteLine(";Lunghezza buffer protezione FLASH in scrittura(FBC_Enable_WMF_Size)");
      W.WriteLine("FLASHWRITEPROTECTION_SIZE=1E");
      W.WriteLine("");
      W.WriteLine(";Offset del buffer protezione FLASH in cancellazione(FBC_Enable_CMF_Begin)");
      W.WriteLine("FLASHCANCELPROTECTION_OFFSET=76");
      W.WriteLine(";Lunghezza buffer protezione FLASH  in cancellazione(FBC_Enable_CMF_Size)");
      W.WriteLine("FLASHCANCELPROTECTION_SIZE=0A");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Memory protection spans 80+1E=9E and IO protection spans 9E+14=B2, which is where the DAC
      // buffer begins.
      W.WriteLine(";PROTEZIONE MEMORIA ED IO");
      W.WriteLine(";Offset del buffer protezione memoria (FBC_Enable_WM_Begin)");
      W.WriteLine("MEMPROTECTION_OFFSET=80");
      W.WriteLine(";Lunghezza buffer protezione memoria (FBC_Enable_WM_Size)");
      W.WriteLine("MEMPROTECTION_SIZE=1E");
      W.WriteLine("");
      W.WriteLine(";Offset del buffer protezione IO (FBC_Enable_WIO_Begin)");
      W.WriteLine("IOPROTECTION_OFFSET=9E");
      W.WriteLine(";Lunghezza buffer protezione IO (FBC_Enable_WIO_Size)");
      W.WriteLine("IOPROTECTION_SIZE=14");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      W.WriteLine(";DAC");
      W.WriteLine(";Offset del buffer DAC(FBC_WDAC_B_Config_Begin)");
      W.WriteLine("DACPROGRAMSCONFIGURATION_OFFSET=B2");
      W.WriteLine(";Lunghezza buffer DAC (FBC_WDAC_B_Config_Size)");
      W.WriteLine("DACPROGRAMSCONFIGURATION_SIZE=0A");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Field values and engineering tables are absolute addresses, unlike the ADC buffers just
      // below, which are offsets.
      W.WriteLine(";Valori di campo");
      W.WriteLine("FIELDAREA_ADDRESS=18400");
      W.WriteLine(";Tabelle di Ingegnerizzazione");
      W.WriteLine("ENGAREA_ADDRESS=18500");
      // The offsets here are not in file order: SCHEDULER_OFFSET (C0) sits between the ADC
      // programs buffer (BC+04=C0) and the ADC processing buffer (C0+04=C4).
      W.WriteLine(";ADC PROGRAMS");
      W.WriteLine(";Offset del buffer configurazione programmi ADC (FBC_Buffer_RADC_Setting_Begin)");
      W.WriteLine("ADCPROGRAMSCONFIGURATION_OFFSET=BC");
      W.WriteLine(";Lunghezza buffer configurazione programmi ADC (FBC_Buffer_RADC_Size)");
      W.WriteLine("ADCPROGRAMSCONFIGURATION_SIZE=04");
      W.WriteLine(";ADC PROCESSING");
      W.WriteLine(";Offset del buffer configurazione ADC (FBC_Buffer_AI_Begin)");
      W.WriteLine("ADCPROCESSINGCONFIGURATION_OFFSET=C4");
      W.WriteLine(";Lunghezza buffer configurazione ADC (FBC_Buffer_AI_Size)");
      W.WriteLine("ADCPROCESSINGCONFIGURATION_SIZE=40");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      W.WriteLine(";SCHEDULER");
      W.WriteLine(";Offset del buffer configurazione scheduler (FBC_Scheduler_Begin)");
      W.WriteLine("SCHEDULER_OFFSET=C0");
      W.WriteLine(";Lunghezza buffer  configurazione scheduler  (FBC_Scheduler_Size)");
      W.WriteLine("SCHEDULER_SIZE=04");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Absolute address of the factory-settings block; its note gives the block a length of 1k.
      W.WriteLine(";IMPOSTAZIONI DI FABBRICA");
      W.WriteLine(";Indirizzo del blocco delle impostazioni di fabbrica lungo 1k");
      W.WriteLine("FARM_BLOCK=18000");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Addresses and lengths of the scheduler's launch table and type table, followed by the
      // limits on how many primitive modules and module types the scheduler accepts.
      W.WriteLine(";Definizione posizione tabella di lancio (Sch_List_Program)");
      W.WriteLine("SCHEDULERPROGRAMLISTBUFFER_ADDRESS=1FB00");
      W.WriteLine("SCHEDULERPROGRAMLISTBUFFER_LEN=100");
      W.WriteLine(";Definizione posizione tabella dei tipi (Sch_Rec_Type_Program)");
      W.WriteLine("SCHEDULERPROGRAMTYPELISTBUFFER_ADDRESS=1F300");
      W.WriteLine("SCHEDULERPROGRAMTYPELISTBUFFER_LEN=800");
      W.WriteLine(";Massimo numero di moduli primitivi schedulabili dallo scheduler");
      W.WriteLine("SCHEDULER_MAXSCHEDULEDMODULES=FD");
      W.WriteLine(";Massimo numero di tipi di moduli primitivi schedulabili dallo scheduler");
      W.WriteLine("SCHEDULER_MAXSCHEDULEDMODULETYPES=FF");
      W.WriteLine(";IMPOSTAZIONI AREE DI MEMORIA");
      W.WriteLine(";Definizione buffer di configurazione (Sch_Config_Program)");
      // These areas also chain: the configuration buffer 19000+06300 ends at 1F300 where the type
      // table starts, 1F300+800 reaches the launch table at 1FB00, and 1FB00+100 reaches
      // CONFIGURATION_BLOCK at 1FC00.
      W.WriteLine("CONFIGURATIONBUFFER_ADDRESS=19000");
      W.WriteLine("CONFIGURATIONBUFFER_LEN=06300");
      W.WriteLine(";Definizione buffer di configurazione per le versioni");
      W.WriteLine("CONFIGURATIONBUFFERVERSIONS_ADDRESS=1F200");
      W.WriteLine("CONFIGURATIONBUFFERVERSIONS_LEN=00100");
      W.WriteLine(";Definizione buffer di lavoro (Sch_WB_Program)");
      // The work buffer 50000+04000 ends at 54000, which is VVAREA_ADDRESS. The backup work buffer
      // B0400+00500 ends at B0900, where the setpoint buffer begins.
      W.WriteLine("WORKBUFFER_ADDRESS=50000");
      W.WriteLine("WORKBUFFER_LEN=04000");
      W.WriteLine(";Definizione buffer di lavoro backup (Sch_WB_Backup_Program)");
      W.WriteLine("BACKUPWORKBUFFER_ADDRESS=B0400");
      W.WriteLine("BACKUPWORKBUFFER_LEN=00500");
      W.WriteLine(";Definizione buffer setpoints");
      W.WriteLine("SETPOINTBUFFER_ADDRESS=B0900");
      W.WriteLine("SETPOINTBUFFER_LEN=E3000");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // One block per primitive module type, 24 in all, numbered 01H to 18H. Each block has the
      // same five keys (FLAGS, CALLADDRESS, CFGB, WRKB, BWRKB), each suffixed with the two hex
      // digits of the type number and H.
      W.WriteLine(";IMPOSTAZIONI MODULI PRIMITIVI");
      W.WriteLine(";Comparatore");
      W.WriteLine("MODULE_FLAGS_01H=00");
      W.WriteLine("MODULE_CALLADDRESS_01H=010BC8");
      W.WriteLine("MODULE_CFGB_01H=22");
      W.WriteLine("MODULE_WRKB_01H=03");
      W.WriteLine("MODULE_BWRKB_01H=00");
      W.WriteLine(";Logic Gate");
      W.WriteLine("MODULE_FLAGS_02H=00");
      W.WriteLine("MODULE_CALLADDRESS_02H=010000");
      W.WriteLine("MODULE_CFGB_02H=87");
      W.WriteLine("MODULE_WRKB_02H=03");
      W.WriteLine("MODULE_BWRKB_02H=00");
      W.WriteLine(";Timer 01");
      W.WriteLine("MODULE_FLAGS_03H=00");
      W.WriteLine("MODULE_CALLADDRESS_03H=010284");
      W.WriteLine("MODULE_CFGB_03H=1A");
      W.WriteLine("MODULE_WRKB_03H=03");
      W.WriteLine("MODULE_BWRKB_03H=04");
      W.WriteLine(";Timer 02");
      W.WriteLine("MODULE_FLAGS_04H=00");
      W.WriteLine("MODULE_CALLADDRESS_04H=010422");
      W.WriteLine("MODULE_CFGB_04H=1A");
      W.WriteLine("MODULE_WRKB_04H=03");
      W.WriteLine("MODULE_BWRKB_04H=04");
      W.WriteLine(";Timer 03");
      W.WriteLine("MODULE_FLAGS_05H=00");
      W.WriteLine("MODULE_CALLADDRESS_05H=0105F5");
      W.WriteLine("MODULE_CFGB_05H=1A");
      W.WriteLine("MODULE_WRKB_05H=03");
      W.WriteLine("MODULE_BWRKB_05H=04");
      W.WriteLine(";Counter");
      W.WriteLine("MODULE_FLAGS_06H=00");
      W.WriteLine("MODULE_CALLADDRESS_06H=010148");
      W.WriteLine("MODULE_CFGB_06H=20");
      W.WriteLine("MODULE_WRKB_06H=03");
      W.WriteLine("MODULE_BWRKB_06H=04");
      W.WriteLine(";Move Data");
      // Move Data (07H) and Enthalpy (0BH) are the only blocks with FLAGS set to 01; all the
      // others use 00.
      W.WriteLine("MODULE_FLAGS_07H=01");
      W.WriteLine("MODULE_CALLADDRESS_07H=010FC8");
      W.WriteLine("MODULE_CFGB_07H=1f");
      W.WriteLine("MODULE_WRKB_07H=39");
      W.WriteLine("MODULE_BWRKB_07H=0C");
      W.WriteLine(";Program On Off");
      W.WriteLine("MODULE_FLAGS_08H=00");
      W.WriteLine("MODULE_CALLADDRESS_08H=0107A4");
      W.WriteLine("MODULE_CFGB_08H=10");
      W.WriteLine("MODULE_WRKB_08H=05");
      W.WriteLine("MODULE_BWRKB_08H=00");
      W.WriteLine(";Math2Args");
      W.WriteLine("MODULE_FLAGS_09H=00");
      W.WriteLine("MODULE_CALLADDRESS_09H=011A85");
      W.WriteLine("MODULE_CFGB_09H=1A");
      W.WriteLine("MODULE_WRKB_09H=03");
      W.WriteLine("MODULE_BWRKB_09H=00");
      W.WriteLine(";Promoter");
      W.WriteLine("MODULE_FLAGS_0AH=00");
      W.WriteLine("MODULE_CALLADDRESS_0AH=012489");
      W.WriteLine("MODULE_CFGB_0AH=0F");
      W.WriteLine("MODULE_WRKB_0AH=03");
      W.WriteLine("MODULE_BWRKB_0AH=00");
      W.WriteLine(";Enthalpy");
      W.WriteLine("MODULE_FLAGS_0BH=01");
      W.WriteLine("MODULE_CALLADDRESS_0BH=01278C");
      W.WriteLine("MODULE_CFGB_0BH=25");
      W.WriteLine("MODULE_WRKB_0BH=3F");
      W.WriteLine("MODULE_BWRKB_0BH=00");
      W.WriteLine(";Move Data1");
      W.WriteLine("MODULE_FLAGS_0CH=00");
      W.WriteLine("MODULE_CALLADDRESS_0CH=011350");
      W.WriteLine("MODULE_CFGB_0CH=25");
      W.WriteLine("MODULE_WRKB_0CH=03");
      W.WriteLine("MODULE_BWRKB_0CH=0C");
      W.WriteLine(";PID");
      W.WriteLine("MODULE_FLAGS_0DH=00");
      W.WriteLine("MODULE_CALLADDRESS_0DH=012A5C");
      W.WriteLine("MODULE_CFGB_0DH=25");
      W.WriteLine("MODULE_WRKB_0DH=29");
      W.WriteLine("MODULE_BWRKB_0DH=00");
      W.WriteLine(";ROnOff");
      W.WriteLine("MODULE_FLAGS_0EH=00");
      W.WriteLine("MODULE_CALLADDRESS_0EH=013227");
      W.WriteLine("MODULE_CFGB_0EH=35");
      W.WriteLine("MODULE_WRKB_0EH=15");
      W.WriteLine("MODULE_BWRKB_0EH=00");
      W.WriteLine(";PWM");
      W.WriteLine("MODULE_FLAGS_0FH=00");
      W.WriteLine("MODULE_CALLADDRESS_0FH=01347D");
      W.WriteLine("MODULE_CFGB_0FH=14");
      W.WriteLine("MODULE_WRKB_0FH=06");
      W.WriteLine("MODULE_BWRKB_0FH=00");
      W.WriteLine(";Analog Switch");
      W.WriteLine("MODULE_FLAGS_10H=00");
      W.WriteLine("MODULE_CALLADDRESS_10H=01353A");
      W.WriteLine("MODULE_CFGB_10H=16");
      W.WriteLine("MODULE_WRKB_10H=03");
      W.WriteLine("MODULE_BWRKB_10H=00");
      W.WriteLine(";Compensator");
      W.WriteLine("MODULE_FLAGS_11H=00");
      W.WriteLine("MODULE_CALLADDRESS_11H=013703");
      W.WriteLine("MODULE_CFGB_11H=1A");
      W.WriteLine("MODULE_WRKB_11H=03");
      W.WriteLine("MODULE_BWRKB_11H=00");
      W.WriteLine(";Inserter1");
      W.WriteLine("MODULE_FLAGS_12H=00");
      W.WriteLine("MODULE_CALLADDRESS_12H=013953");
      W.WriteLine("MODULE_CFGB_12H=77");
      W.WriteLine("MODULE_WRKB_12H=1F");
      W.WriteLine("MODULE_BWRKB_12H=05");
      W.WriteLine(";Inserter2");
      W.WriteLine("MODULE_FLAGS_13H=00");
      W.WriteLine("MODULE_CALLADDRESS_13H=013F94");
      W.WriteLine("MODULE_CFGB_13H=77");
      W.WriteLine("MODULE_WRKB_13H=1F");
      W.WriteLine("MODULE_BWRKB_13H=05");
      W.WriteLine(";Conv3P");
      W.WriteLine("MODULE_FLAGS_14H=00");
      W.WriteLine("MODULE_CALLADDRESS_14H=0148CB");
      W.WriteLine("MODULE_CFGB_14H=33");
      W.WriteLine("MODULE_WRKB_14H=1C");
      W.WriteLine("MODULE_BWRKB_14H=03");
      W.WriteLine(";DataLogger");
      W.WriteLine("MODULE_FLAGS_15H=00");
      W.WriteLine("MODULE_CALLADDRESS_15H=014F57");
      W.WriteLine("MODULE_CFGB_15H=43");
      W.WriteLine("MODULE_WRKB_15H=04");
      W.WriteLine("MODULE_BWRKB_15H=2B");
      W.WriteLine(";StructureManager");
      W.WriteLine("MODULE_FLAGS_16H=00");
      W.WriteLine("MODULE_CALLADDRESS_16H=015B98");
      W.WriteLine("MODULE_CFGB_16H=4C");
      W.WriteLine("MODULE_WRKB_16H=08");
      W.WriteLine("MODULE_BWRKB_16H=00");
      W.WriteLine(";BitManager");
      W.WriteLine("MODULE_FLAGS_17H=00");
      W.WriteLine("MODULE_CALLADDRESS_17H=015CA9");
      W.WriteLine("MODULE_CFGB_17H=2C");
      W.WriteLine("MODULE_WRKB_17H=03");
      W.WriteLine("MODULE_BWRKB_17H=00");
      W.WriteLine(";FlipFlop");
      W.WriteLine("MODULE_FLAGS_18H=00");
      W.WriteLine("MODULE_CALLADDRESS_18H=015D42");
      W.WriteLine("MODULE_CFGB_18H=25");
      W.WriteLine("MODULE_WRKB_18H=03");
      W.WriteLine("MODULE_BWRKB_18H=01");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";==========================================================");
      // Constant area in flash: an address and a length, plus the length of its contiguous region
      // for bit (bool) constants.
      W.WriteLine(";AREA DI MEMORIA COSTANTI (FLASH)");
      W.WriteLine(";Area di allocazione Costanti");
      W.WriteLine("CVAREA_ADDRESS=18C00");
      W.WriteLine("CVAREA_LEN=00300");
      W.WriteLine(";Area di allocazione Costanti tipo Bit(bool) contigua");
      W.WriteLine("CVBITAREA_LEN=00100");
      W.WriteLine(";==========================================================");
      W.WriteLine(";==========================================================");
      // Volatile areas for variables, program I/O memory and analog input and output. Each
      // *BITAREA_LEN key gives the length of a contiguous bit region.
      W.WriteLine(";AREA DI MEMORIA VOLATILE");
      W.WriteLine(";Area di allocazione Variabili Volatili");
      W.WriteLine("VVAREA_ADDRESS=54000");
      W.WriteLine("VVAREA_LEN=01000");
      W.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Volatili contigua");
      W.WriteLine("VVBITAREA_LEN=00100");
      W.WriteLine(";Area di allocazione I/O programmi Memoria Volatile");
      W.WriteLine("VMAREA_ADDRESS=55100");
      W.WriteLine("VMAREA_LEN=01800");
      W.WriteLine(";Area Memoria Bit Volatile (Allocazione I/O programmi) contigua");
      W.WriteLine("VMBITAREA_LEN=01700");
      W.WriteLine(";Area di allocazione Input Analogici Ingegnerizzati");
      W.WriteLine("AIBINAREAS_ADDRESS=02F40F");
      W.WriteLine(";Area di allocazione Input Analogici Binari");
      W.WriteLine("AIEUAREAS_ADDRESS=02F46F");
      W.WriteLine(";Area di allocazione Uscite Analogiche");
      W.WriteLine("AOAREAS_ADDRESS=02F4CF");
      W.WriteLine(";Area di allocazione Uscite Analogiche Backup");
      W.WriteLine("AOBAREAS_ADDRESS=0B0100");
      W.WriteLine(";==========================================================");
      // Shared variables. The note on SVBITAREA_LEN describes it as a backward displacement from
      // SVAREA_ADDRESS, not a forward length.
      W.WriteLine(";Area di allocazione Variabili Condivise");
      W.WriteLine("SVAREA_ADDRESS=58100");
      W.WriteLine("SVAREA_LEN=120");
      W.WriteLine(";Spiazzamento indietro rispetto a SVAREA_ADDRESS");
      W.WriteLine("SVBITAREA_LEN=4");
      W.WriteLine(";==========================================================");
      W.WriteLine(";==========================================================");
      W.WriteLine(";==========================================================");
      // Battery-backed non-volatile variable area and its contiguous bit region.
      W.WriteLine(";AREA DI MEMORIA NON VOLATILE (BATTERIA TAMPONE)");
      W.WriteLine(";Area di allocazione Variabili Non Volatili");
      W.WriteLine("NVVAREA_ADDRESS=C0400");
      W.WriteLine("NVVAREA_LEN=AFC00");
      W.WriteLine(";Area di allocazione Variabili tipo Bit(bool) Non Volatili contigua");
      W.WriteLine("NVVBITAREA_LEN=00800");
      W.WriteLine(";==========================================================");
      W.WriteLine("");
      W.WriteLine(";=============================================================================");
      // StreamWriter buffers its text, so Flush has to run before FS is closed, or the tail of the
      // file would never reach the stream.
      W.Flush();
      FS.Close();
    }
    /// <summary>
    /// Returns "plc" in the base class; since the method is internal virtual, subclasses in the
    /// assembly can return their own value.
    /// </summary>
    internal virtual string GetCompatibleSource()
    {
      return "plc";
    }

    /// <summary>
    /// Orders PLCs by Code ascending: a Code of 3 against 5 gives -1, and equal codes give 0. This
    /// is what sorting through IComparable uses.
    /// </summary>
    public int CompareTo(object obj)
    {
      if (this.Code > (obj as PLC).Code)
      {
        return 1;
      }
      else if (this.Code < (obj as PLC).Code)
      {
        return -1;
      }
      else
      {
        return 0;
      }
    }

    /// <summary>
    /// Empty in the base class, so calling it on a plain PLC does nothing; subclasses override it
    /// to act.
    /// </summary>
    internal virtual void ModifyProtocolParameters()
    {
    }
  }
}
