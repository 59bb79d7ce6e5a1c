using System.Windows.Forms;
using System.ComponentModel;

namespace PLCSketch {
	// Classe per gestire il multilingua
	public enum Languages : byte {
		/// <summary>
		/// The stored values 0 and 1 are part of the enum's contract, and changing them alters
		/// saved language choices.
		/// </summary>
		[Description("Italiano")]
		Italian = 0,
		[Description("Inglese")]
		English = 1
	}

    // Tipo di immagini presenti nella project explorer images list
    internal enum ProjectExplorerImages : int {
        Project = 0,
        PLC = 1,
        PLCSettings = 2,
        Programs = 8,
        Modem = 4,
        HMI_PANELS = 7,
        Program = 9,
        PLCRun = 15,
        PLCPause = 16,
        PLCnoDebug = 17,
        PLCMaster = 19,
        HMI = 10,
        Program_Cyclic = 21,
        Program_OneShoot = 22,
        Program_Event = 23,
        POUS = 24,
        HMI_OPC = 25,
        HMI_PANEL = 26,
        HMI_SYSCNET = 27,
        HMI_MOBILE = 28,
        SUPERVISION = 33,
        Program_3OneShoot = 34,
        Synoptic = 35,
        Users = 36,
        SYNOPTICS = 37,
        Alarms = 38,
        Alarm = 30,
        User_Admin = 39,
        User_Manager = 40,
        User_Supervisor = 41,
        User_Maintainer = 42,
        User_Guest = 43,
        PLCAREAS = 44,
        Folder = 45,
        PLCSA = 46,
        PLCSAPANEL = 47,
        Trends = 48,
        Scripts = 49,
        Trend = 50,
        DDCTrend = 51,
        HMI_PANELTOUCH = 52,
        PLCCOMPACT = 53,
        DASHBOARDS = 54,
        DASHBOARD = 55,
        PLCDA = 56,
		PLCBECK = 57,
        Historians1 = 48,
        HistorianDB = 58,
        HistorianTrend = 59,
        Historians = 60,
        SlaveCompact = 20,
        SoloBoard=65
        
	}

    /// <summary>
    /// The tree nodes' names for the project explorer images: each is ProjectExplorerImages' index
    /// of the same picture.
    /// </summary>
    internal enum ImageIndexes : int {
        PLC = ProjectExplorerImages.PLC, PLCMASTER = ProjectExplorerImages.PLCMaster, PLCRUN = ProjectExplorerImages.PLCRun,
        PLCPAUSE = ProjectExplorerImages.PLCPause, PLCNODEBUG = ProjectExplorerImages.PLCnoDebug, PLG_SETTINGS = ProjectExplorerImages.PLCSettings,
        STANDALONEPLC = ProjectExplorerImages.PLCSA, GPANEL = ProjectExplorerImages.PLCSAPANEL, NSTOUCH = ProjectExplorerImages.PLCDA,
        WCEBECKHOFF = ProjectExplorerImages.PLCBECK, COMPACTMASTER = ProjectExplorerImages.PLCCOMPACT, COMPACTSLAVE = ProjectExplorerImages.SlaveCompact,
        COMPACT_SOLOSLAVE = ProjectExplorerImages.SoloBoard, TOUCH = ProjectExplorerImages.HMI_PANELTOUCH, FOLDER_CLOSED = ProjectExplorerImages.Folder,
        IMAGE = ProjectExplorerImages.Program
    }

    /// <summary>Command byte (offset 7) of a DDCX in-board message: 42, the write that SmartBoardIOMIX22, MLSmartBoardIO44 and DDCModuloWceBoard put there.</summary>
    public enum InBoardDDCX_Command : byte { WRITE_AO = 42 }

    /// <summary>Count byte (offset 14) of the AA44's analog-output message: its 4 outputs, as MLSmartBoardIO44 gives its 4.</summary>
    public enum InBoardAOPT_Command : byte { INIT = 4 }

	public interface ICompile {
		bool Modified { get; }
	}
}
