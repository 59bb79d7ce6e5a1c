/*
 * Holds a PLC project in memory and moves it to and from disk. Load reads the binary project file,
 * then every subfolder that has a Plc.cfg, and the side files for panels, areas, supervision
 * projects, sensors, trends, historians, touch panels and script; Save writes the same set back
 * after zipping a backup of the folder. Between the two, the class builds derived data from the
 * PLCs and their FBD programs: HMI trees for export, operator-panel menus, the shared-area message
 * table and the OPC item list of the supervision project. The Changed flag, mirrored into
 * WPFProject through IsAbsolutelyChanged, tracks edits, and IsChanged also compares memory against
 * disk.
 */
using System;
using System.IO;
using LorleLor;
using RalroVio.Controls;
using LorleLor.Serialization;
using System.Drawing.Printing;
using SelriVo.IO;
using SelriVo.IO.Drivers;
using System.Collections;
using System.Collections.Generic;
using PLCSketch.Resources;
using System.Windows.Forms;
using System.Management;
using SelriVo.Serialization;
using System.Reflection;
using Scada.Server.Alarms;
using Alarm = Scada.Server.Alarms.Alarm;
using SelriVo.DataLogger;
using SelriVo.Historian;
using System.Linq;

namespace PLCSketch
{
	[FileVersion("CFG_V01")]
	public class Project
	{
		#region Variables

		/// <summary>
		/// Dirty flag for the project's own data. It is read through IsAbsolutelyChanged, which
		/// also looks at WPFProject, and it is cleared by Save, Load and IsChanged.
		/// </summary>
		public bool Changed;
		/// <summary>
		/// Keyed by the full path of a PLC folder. IsChanged compares disk and memory only for PLC
		/// folders found in this map.
		/// </summary>
		internal Dictionary<string, PLC> m_PLCOpened;
		/// <summary>
		/// Replaced by Load from Areas.xml and written by SaveAreaConfiguration. When it is loaded,
		/// its area list is also handed to the property editor.
		/// </summary>
		public AreasConfiguration AreasConfiguration;

		/// <summary>
		/// Load sets Name and Path again from the file path it was given, so FileName points back
		/// at the file just read even when the .prj was renamed or moved.
		/// </summary>
		[BinSerializable(0)]
		public string Name;
		[BinSerializable(1)]
		public string Path;
		[BinSerializable(2)]
		public CompilerSettings CompilerSettings;
		[BinSerializable(5)]
		public bool PrintCover;
		[BinSerializable(6)]
		public bool PrintIndex;
		[BinSerializable(7)]
		public bool PrintReserved1;
		[BinSerializable(8)]
		public bool PrintReserved2;
		[BinSerializable(9)]
		public bool PrintReserved3;
		[BinSerializable(20)]
		public uint MajorVersion;
		[BinSerializable(21)]
		public uint MinorVersion;
		[BinSerializable(22)]
		public uint RebuildVersion;
		[BinSerializable(23)]
		public DateTime CreatedDate;
		[BinSerializable(24)]
		public DateTime PrintedDate;
		[BinSerializable(25)]
		public DateTime CompiledDate;
		[BinSerializable(26)]
		public DateTime DownloadDate;
		[BinSerializable(30)]
		public string Client;
		[BinSerializable(31)]
		public string ClientAddress1;
		[BinSerializable(32)]
		public string ClientAddress2;
		[BinSerializable(33)]
		public string Maker;
		[BinSerializable(34)]
		public string MakerAddress1;
		[BinSerializable(35)]
		public string MakerAddress2;
		[BinSerializable(36)]
		public string Designer;
		[BinSerializable(37)]
		public string Job;
		[BinSerializable(40)]
		public SharedVariables SharedVariables;
		/// <summary>
		/// Holds the last value handed out by GetNewUniqueID. It starts at 0, so the first ID
		/// issued is 1.
		/// </summary>
		[BinSerializable(50)]
		public int UniqueIDCounter;
		public PrinterSettings PrinterSettings;
		[BinSerializable(53)]
		public int ReserverdInt1;
		[BinSerializable(54)]
		public int ReserverdInt2;
		[BinSerializable(55)]
		public int ReserverdInt3;
		[BinSerializable(59)]
		public bool ReserverdBool1;
		[BinSerializable(60)]
		public bool ReserverdBool2;
		[BinSerializable(61)]
		public bool ReserverdBool3;
		/// <summary>
		/// Filled by LoadEUs with the sensor definitions from the project's Sensori folder. Each
		/// entry is also added to App.EUs.
		/// </summary>
		public List<EU> ProjectEUs;
		/// <summary>
		/// Supervision project at Supervision\Scada45.csproj, attached by Load or CreateVSProject.
		/// Its Changed flag counts toward IsAbsolutelyChanged, and Save writes it after the
		/// project's own files.
		/// </summary>
		public SelriVo.Designer.WPFProject WPFProject;
		/// <summary>
		/// Companion project under Supervision\Silverlight. Save copies the supervision project
		/// into it before saving it.
		/// </summary>
		public SelriVo.Designer.SilverlightProject SLProject;
		/// <summary>
		/// Operator panels stored in Panels.pan. UpdatePanelTrees regenerates the ones linked to
		/// the project.
		/// </summary>
		public List<OperatorPanel> Panels;
		public PLC CurrentPLC;
		/// <summary>
		/// Read from datalogger.xml. Load hands this same instance to WPFProject, so both refer to
		/// one object.
		/// </summary>
		public TrendsNamespace DataLogger;
		public HistorianConfiguration Historians;
		/// <summary>
		/// Text of script.cs. Save writes the file only when this text is non-empty, and Load
		/// resets it to empty when the file is absent.
		/// </summary>
		public string Script = "";
		/// <summary>
		/// One entry per PLC folder, which Load adds in directory order. The tree builders below
		/// walk this list in order.
		/// </summary>
		public PLCs PLCs;

		[BinSerializable(56)]
		public string TelephoneNumber = "";
		[BinSerializable(57)]
		public string IP = "";
		[BinSerializable(58)]
		public string ReservedString1 = "";
		/// <summary>
		/// StructType entries. Name lookups here ignore case, while compatibility lookups go
		/// through StructType.IsEqual.
		/// </summary>
		[BinSerializable(62)]
		public ArrayList Structures = new ArrayList();
		/// <summary>
		/// Stored in touchpanels.xml. Load falls back to an empty configuration on any read error.
		/// </summary>
		public TouchPanelsConfiguration TouchPanels = new TouchPanelsConfiguration();

		#endregion

		#region Constructors

		/// <summary>
		/// Builds a blank project with placeholder client and maker data, version 1.0.0 and empty
		/// collections. HMIs and PLCs have to exist before CreateDefaultHMI runs at the end,
		/// because that method adds to HMIs and walks PLCs. PLCs is still empty at that point, so
		/// the default HMI starts with no PLC groups.
		/// </summary>
		public Project()
		{
			UniqueIDCounter = 0;
			HMIs = new ArrayList();
			ProjectEUs = new List<EU>();
			DataLogger = new TrendsNamespace();
			Historians = new HistorianConfiguration();
            AreasConfiguration = new AreasConfiguration();
			Panels = new List<OperatorPanel>();
			// This runs while WPFProject is still null, so only Changed is cleared here.
			IsAbsolutelyChanged = false;
			m_PLCOpened = new Dictionary<string, PLC>();

			
			ReservedString1 = "";

			CreatedDate = DateTime.Now;
			// Compile and download dates start at DateTime.MinValue, while the creation and print
			// dates take the current time.
			CompiledDate = DateTime.MinValue;
			PrintedDate = DateTime.Now;
			DownloadDate = DateTime.MinValue;

			Maker = "Example Automation Ltd";
			MakerAddress1 = "Via Esempio, 1";
			MakerAddress2 = "00000 - Localita (XX)";
			Client = "Il Cliente";
			ClientAddress1 = "Via G.Verdi, 10";
			ClientAddress2 = "00100 - Roma";
			Job = "Impianto";
			Designer = "Sig. Nome Cognome";

			MajorVersion = 1;
			MinorVersion = 0;
			RebuildVersion = 0;

			PLCs = new PLCs();
			SharedVariables = new SharedVariables();
			CompilerSettings = new CompilerSettings();

			PrinterSettings = null;

			Structures = new ArrayList();
			CreateStandardsStructures();

			// create default Hmi
			CreateDefaultHMI();
		}

		#endregion

		#region Properties

		/// <summary>
		/// True when either this project or the supervision project is marked changed; with
		/// WPFProject null only Changed counts. Setting it writes the same value to both, so
		/// clearing it after a save resets the two flags together.
		/// </summary>
		public bool IsAbsolutelyChanged
		{
			get
			{
				if (Changed == true) return true;
				if ((WPFProject != null) && (WPFProject.Changed == true)) return true;
				return false;
			}
			set
			{
				Changed = value;
				if (WPFProject != null) WPFProject.Changed = value;
			}
		}

		/// <summary>
		/// Backslash-joined path of the binary project file. For example, Path D:\Jobs\Line1 and
		/// Name Line1 give D:\Jobs\Line1\Line1.prj.
		/// </summary>
		public string FileName
		{
			get
			{
				return this.Path + "\\" + this.Name + ".prj";
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Increments first and then returns, so IDs run 1, 2, 3 in a fresh project and this method
		/// never hands the same value out twice.
		/// </summary>
		public int GetNewUniqueID()
		{
			UniqueIDCounter++;
			return UniqueIDCounter;
		}

		/// <summary>
		/// Adds one HMI set up for tele use, organised by PLC and exported as an OPC database. It
		/// is filled from the current PLCs and only then named from the STRING_HMITELE resource.
		/// FillTeleItem, HasTeleItem and SyncronizeTeleAlarm later pick HMIs by their UseTele flag.
		/// </summary>
		internal void CreateDefaultHMI()
		{
			HMI h = new HMI();
			h.UseTele = true;
			h.HMIType = HMI.HMITypes.Namespace;
			h.Organization = HMI.Organizations.PLC;
			h.ExportType = HMI.ExportTypes.OPC_DATABASETELE;
			GenerateHMIbyPLC(ref h);
			h.Name = ResStrings.STRING_HMITELE;
			HMIs.Add(h);
		}

		public void CreateStandardsStructures()
		{

		}

		/// <summary>
		/// Major and minor print as they are, and the rebuild number is padded to four digits. For
		/// example, 1, 0, 5 gives 1.0.0005, and a rebuild of 12345 keeps all five digits.
		/// </summary>
		public string Version()
		{
			return string.Format("{0}.{1}.{2}", MajorVersion.ToString(), MinorVersion.ToString(), RebuildVersion.ToString().PadLeft(4, '0'));
		}

		/// <summary>
		/// Returns the smallest positive ID not used by any shared variable. It scans upward from 1
		/// and checks every variable for each candidate: IDs 1, 2 and 4 give 3, and an empty list
		/// gives 1. Only SharedVariables is checked, not PLC or program variables.
		/// </summary>
		public int GetNewVariableID()
		{
			bool ToRet = false;
			int ID = 1;

			for (ID = 1; ID < int.MaxValue; ID++)
			{
				ToRet = false;
				foreach (Variable v in SharedVariables.Variables)
				{
					if (v.ID == ID)
					{
						ToRet = true;
						break;
					}
				}
				if (ToRet == false) break;
			}


			return ID;
		}

		/// <summary>
		/// Keeps an existing channel file from the supervision exe folder when its first channel is
		/// TCP. In every other case it replaces the channel setup with one serial channel built
		/// from App.ComSettings: a missing or unreadable file, an empty channel list, or a non-TCP
		/// first channel. The method does nothing without WPFProject.
		/// </summary>
		public void SetSerialAsDefault()
		{
			if (WPFProject != null)
			{
				// Stays true unless the file loads and its first channel is TCP. A load exception
				// is swallowed and leaves it true.
				bool cambia = true;
				ChannelsConfiguration a;

				try
				{
					ChannelsConfiguration c = ChannelsConfiguration.Load(WPFProject.ProjectPath + "\\exe\\" + "Channels.xml");

					if (c.Channels.Count > 0) if (c.Channels[0] is TCPChannelConfiguration)
						{
							WPFProject.ChannelsConfiguration = c;
							cambia = false;
						}
				}
				catch
				{

				}

				if (cambia == false) return;

				a = new ChannelsConfiguration();
				SerialChannelConfiguration c1 = new SerialChannelConfiguration();

				c1.PortName = App.ComSettings.Port;
				c1.Name = "CH0_Scada";
				c1.BlackListMode = false;
				c1.BaudRate = App.ComSettings.Baudrate;
				c1.DataBits = App.ComSettings.DataBits;

				// StopBits codes 0, 1 and 2 map to One, OnePointFive and Two. Any other code
				// leaves StopBits as the newly created object has it.
				if (App.ComSettings.StopBits == 0)
				{
					c1.StopBits = System.IO.Ports.StopBits.One;
				}
				else
					if (App.ComSettings.StopBits == 1)
					{
						c1.StopBits = System.IO.Ports.StopBits.OnePointFive;
					}
					else
						if (App.ComSettings.StopBits == 2)
						{
							c1.StopBits = System.IO.Ports.StopBits.Two;
						}

				// Parity is converted by plain numeric cast, so ParityBit must follow the
				// numbering of System.IO.Ports.Parity: None 0, Odd 1, Even 2, Mark 3, Space 4.
				c1.Parity = (System.IO.Ports.Parity)App.ComSettings.ParityBit;

				c1.ReadTimeout = (int)App.ComSettings.ReadIntervalTimeout;
				c1.WriteTimeout = (int)App.ComSettings.WriteTotalTimeoutConstant;

				a.Channels.Add(c1);
				// The new configuration holds only this serial channel, with the listener turned
				// off.
				a.Listener.Enabled = false;
				WPFProject.ChannelsConfiguration = a;
			}
		}

		/// <summary>
		/// Creates the supervision project in Path\Supervision only when none is attached yet, sets
		/// its channels through SetSerialAsDefault, then tries to create the Silverlight project.
		/// It returns true once the main project exists, even if the Silverlight one could not be
		/// made. It returns false when a project was already attached or creation failed.
		/// </summary>
		public bool CreateVSProject()
		{
			if (WPFProject == null)
			{
				if (SelriVo.Designer.EditorHelper.CreateNewProject(Path + "" + "\\Supervision" + "\\Scada45.csproj"))
				{
					WPFProject = SelriVo.Designer.EditorHelper.CurrentProject;

					// WPFProject must be assigned first, because SetSerialAsDefault returns at
					// once while it is null.
					SetSerialAsDefault();


					if (SelriVo.Designer.EditorHelper.CreateNewSLProject(Path + "" + "\\Supervision\\Silverlight" + "\\ScadaWeb45.csproj"))
					{
						SLProject = SelriVo.Designer.EditorHelper.CurrentSLProject;
					}

					return true;
				}
				else
				{
					return false;
				}
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Creates Path plus its Bin, Output and HMI subfolders, but only when Path does not exist
		/// yet; it then returns true. An existing Path is left as it is, including its subfolders,
		/// and the result is false.
		/// </summary>
		public bool CreateDirectory()
		{
			DirectoryInfo plc = new DirectoryInfo(Path);

			if (plc.Exists == false)
			{
				Directory.CreateDirectory(Path);
				Directory.CreateDirectory(Path + "" + "" + "\\Bin");
				Directory.CreateDirectory(Path + "" + "" + "" + "\\Output");
				Directory.CreateDirectory(Path + "" + "" + "\\HMI");

				return true;
			}

			return false;
		}

		/// <summary>
		/// Quick save. It writes the binary project file, then saves the given PLC and then the
		/// program, skipping the backup, version file and side files that Save handles. Any
		/// argument may be null and is then skipped. The first exception stops the remaining steps
		/// and is rethrown.
		/// </summary>
		public static void SaveNoDeep(Project project, PLC plc, FBDProgram program)
		{
			try
			{
				if (project != null)
				{
					FileStream f = new FileStream(project.FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
					LorleLor.Serialization.BinarySerializer binser = new LorleLor.Serialization.BinarySerializer();
					binser.Serialize(f, project);
					f.Close();
				}

				if (plc != null)
					plc.Save();

				if (program != null)
					program.Save();
			}
			catch (Exception ex) { throw ex; }

		}

		/// <summary>
		/// Same steps as the three-argument overload, without a program.
		/// </summary>
		public static void SaveNoDeep(Project project, PLC plc)
		{
			try
			{
				if (project != null)
				{
					FileStream f = new FileStream(project.FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
					LorleLor.Serialization.BinarySerializer binser = new LorleLor.Serialization.BinarySerializer();
					binser.Serialize(f, project);
					f.Close();
				}

				if (plc != null)
					plc.Save();
			}
			catch (Exception ex) { throw ex; }
		}

		/// <summary>
		/// Full save in a fixed order: version.xml, a zipped backup, the binary project file, every
		/// PLC, the panels, trends, historians, touch panels, script and areas files, then the
		/// supervision and Silverlight projects. The change flags are cleared last. Errors in
		/// version.xml and the side files are swallowed. Errors from the project file, the PLCs or
		/// the supervision projects stop the save and are rethrown, which leaves the flags set.
		/// </summary>
		public static void Save(Project project)
		{
			try
			{
				StreamWriter sw = null;
				try
				{
					sw = new StreamWriter(project.Path + "" + "\\version.xml", false);
					Version vv = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
					// Packs the assembly version as Major*1000000 + Minor*100000, so 2.3 writes
					// 2300000. Build and revision are dropped.
					int v2 = vv.Major * 1000000 + vv.Minor * 100000;
					sw.WriteLine("" + v2);
				}
				catch { }

				finally
				{
					if (sw != null) sw.Close();
				}

				// The backup is zipped before the project file is rewritten, so the zip holds the
				// folder as it was before this save.
				if (project != null)  project.CreateBackup();

				FileStream f = new FileStream(project.FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
				LorleLor.Serialization.BinarySerializer binser = new LorleLor.Serialization.BinarySerializer();
				binser.Serialize(f, project);
				f.Close();

				// Before each PLC is saved, any program name whose .prg file is missing from the
				// PLC folder is dropped from ProgramsFile.
				foreach (PLC p in project.PLCs)
				{
					//  mi assicuro che il file del programma ci sia ancora
					for (int IndProgram = 0; IndProgram < p.ProgramsFile.Count; IndProgram++)
					{
						string name = (string)p.ProgramsFile[IndProgram];

						FileInfo fi1 = new FileInfo(p.Path + "" + "\\" + name + ".prg");
						if (fi1.Exists == false)
						{
							p.ProgramsFile.RemoveAt(IndProgram);
							// After a removal the scan restarts from the beginning: -1 plus the
							// loop's ++ gives 0. This way the entries shifted down by RemoveAt are
							// not skipped.
							IndProgram = -1;
						}
					}

					p.Save();
				}

				//salvo i pannelli operatore
				FileInfo fipanel = new FileInfo(project.Path + "" + "\\Panels.pan");
				try
				{
					OperatorPanelCotainer.Save(fipanel.FullName, project.Panels);
				}
				catch
				{
				}

				FileInfo fidl = new FileInfo(project.Path + "" + "\\datalogger.xml");
				try
				{
					TrendsNamespace.Save(fidl.FullName, project.DataLogger);
				}
				catch
				{
				}

				FileInfo fih = new FileInfo(project.Path + "" + "\\Historian.xml");
				try
				{
					if (project.Historians != null)
						HistorianConfiguration.Save(fih.FullName, project.Historians);
				}
				catch
				{
				}

				//salvo le configurazioni dei touch panels
				FileInfo fip = new FileInfo(project.Path + "" + "\\touchpanels.xml");
				try
				{
					TouchPanelsConfiguration.Save(fip.FullName, project.TouchPanels);
				}
				catch
				{
				}

				//salvo lo script
				try
				{
					// An empty script writes nothing, so a script.cs already on disk stays as it
					// was.
					if (project.Script != "")
						File.WriteAllText(project.Path + "" + "\\script.cs", project.Script);
				}
				catch
				{
				}

				project.SaveAreaConfiguration();

				// The project's telephone number is copied into the supervision OPC configuration
				// before that project is saved.
				if (project.WPFProject != null)
				{
					project.WPFProject.OPCConfiguration.TelephoneNumber = project.TelephoneNumber;
				}

				if (project.WPFProject != null)
				{
					project.WPFProject.Save();

					// The Silverlight project is refilled from the supervision project on every
					// save, so its content follows the supervision project.
					if (project.SLProject != null)
					{
						project.SLProject.CopyFromWPF(project.WPFProject);
						project.SLProject.Save(project.WPFProject);
					}
				}

				// Reached only when nothing above threw. The setter clears both this project's
				// flag and the supervision project's flag.
				project.IsAbsolutelyChanged = false;
			}
			catch (Exception ex) { throw ex; }
		}
		/// <summary>
		/// Writes Areas.xml in Path. Errors are swallowed, so a failed write is not reported to the
		/// caller.
		/// </summary>
		public void SaveAreaConfiguration()
		{
			try
			{
                AreasConfiguration.Save(AreasConfiguration, Path + "\\Areas.xml");
			}
			catch
			{
			}
		}
		/// <summary>
		/// Case-insensitive lookup by name: it returns the first entry whose upper-cased name
		/// matches, or null. name must not be null, because it is upper-cased on every comparison.
		/// </summary>
		public StructType GetStructure(string name)
		{
			StructType strval = null;
			foreach (StructType str in Structures)
			{
				if (str.Name.ToUpper() == name.ToUpper())
				{
					strval = str;
					break;
				}
			}
			return strval;
		}

		/// <summary>
		/// Zips the whole project folder into Backup\Backup &lt;date&gt;_&lt;time&gt;.zip, leaving
		/// out every folder named Backup at any depth. It then keeps only the seven newest zips by
		/// creation time. All errors are swallowed, including a failed zip, so Save continues
		/// either way.
		/// </summary>
		public void CreateBackup()
		{
			try
			{
				DirectoryInfo dir = new DirectoryInfo(this.Path + "" + "\\Backup");
				if (dir.Exists == false) dir.Create();

				// Slashes in the date and colons in the time are replaced, since Windows file
				// names cannot contain them. The exact name still depends on the current culture's
				// date and time formats.
				string name = "Backup " + DateTime.Now.ToShortDateString().Replace('/', '-') + "_" + DateTime.Now.ToLongTimeString().Replace(':', ' ') + ".zip";
				ZipStorer ziper = ZipStorer.Create(this.Path + "" + "\\Backup" + "\\" + name, System.Windows.Forms.Application.ProductName);

				dir = new DirectoryInfo(Path);

				// Entry names start with the project Name, such as Name\Bin\file.bin, so unzipping
				// recreates a folder named after the project.
				AddRecursive(ref ziper, dir, this.Name);

				ziper.Close();

				try
				{
					dir = new DirectoryInfo(Path + "" + "\\Backup");
					FileInfo[] NewFile = dir.GetFiles("*.zip");
					// CheckDates sorts newest first. Indexes 0 to 6 survive and every later file
					// is deleted, so with ten zips the three oldest go.
					Array.Sort(NewFile, CheckDates);

					int i = 0;
					foreach (FileInfo fi in NewFile)
					{
						if (i > 6)
						{
							fi.Delete();
						}
						i++;
					}
				}
				catch
				{
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Compares f2 to f1 instead of f1 to f2, which reverses the natural order and puts later
		/// creation times first.
		/// </summary>
		public static int CheckDates(FileInfo f1, FileInfo f2)
		{
			return f2.CreationTime.CompareTo(f1.CreationTime);
		}

		/// <summary>
		/// Adds every file under dir without compression, naming each entry parentname plus its
		/// relative path. It descends into each subfolder except those named Backup, in any letter
		/// case.
		/// </summary>
		private void AddRecursive(ref ZipStorer zipper, DirectoryInfo dir, string parentname)
		{

			foreach (FileInfo file in dir.GetFiles())
			{
				zipper.AddFile(ZipStorer.Compression.Store, file.FullName, parentname + "\\" + file.Name, "");
			}
			foreach (DirectoryInfo subdir in dir.GetDirectories())
			{
				if (subdir.Name.ToUpper() != "BACKUP") AddRecursive(ref zipper, subdir, parentname + "\\" + subdir.Name);
			}
		}

		/// <summary>
		/// Returns the first structure that IsEqual accepts against strsrc, or null when none does.
		/// </summary>
		public StructType GetCompatibleStructure(StructType strsrc)
		{
			foreach (StructType si in Structures)
			{
				if (si.IsEqual(strsrc)) return si;
			}
			return null;
		}

		/// <summary>
		/// Wraps the single variable in a list and hands it to the list overload.
		/// </summary>
		public void RemoveSharedVariableProgramReference(Variable v)
		{
			ArrayList ar = new ArrayList();
			ar.Add(v);
			RemoveSharedVariableProgramReference(ar);
			return;
		}

		/// <summary>
		/// Detaches blocks from the given shared variables in every FBD program of every PLC. A
		/// SharedVariableBlock whose VariableID matches any of the variables gets ID 0 and the name
		/// ??. Each FBD program is saved afterwards whether or not a block changed; other program
		/// kinds are neither checked nor saved.
		/// </summary>
		public void RemoveSharedVariableProgramReference(ArrayList variables)
		{
			foreach (PLC plc in this.PLCs)
			{
				foreach (Program program in plc.GetAllPrograms())
				{
					if (program is FBDProgram)
					{
						foreach (object Diagram in ((FBDProgram)program).Diagrams)
						{
							foreach (object Block in ((Diagram)Diagram).Blocks)
							{
								foreach (Variable v in variables)
									if ((Block is SharedVariableBlock) && ((SharedVariableBlock)Block).VariableID == v.ID)
									{
										((SharedVariableBlock)Block).VariableID = 0;
										((SharedVariableBlock)Block).Name = "??";
									}
							}
						}
						program.Save();
					}
				}
			}
		}

		/// <summary>
		/// Deletes every memory variable typed with this structure, first at PLC level and then
		/// inside each program, freeing its memory through Deallocate and clearing its references.
		/// It then drops the structure from Structures. A PLC is saved only when something was
		/// removed from it. Programs are not saved here, and shared variables are left untouched.
		/// </summary>
		public void RemoveStructure(StructType structure)
		{
			foreach (PLC plc in this.PLCs)
			{
				ArrayList rimuovere = new ArrayList();

				foreach (Variable v in plc.Variables)
				{
					// Type is a set of flags, so the STRUCTURE bit must be present; the structure
					// name must also match exactly, case included.
					if (v is MemoryVariable)
						if (((v.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE) && v.StructureName == structure.Name)
						{
							rimuovere.Add(v);
						}
				}

				// The program list is taken before any removal. The removals below change variable
				// lists, not this list.
				ArrayList progs = plc.GetAllPrograms();

				foreach (MemoryVariable mv in rimuovere)
				{
					plc.Deallocate(mv, mv.Type);
					plc.Variables.Remove(mv);
				}

				foreach (Program prog in progs)
				{
					ArrayList rimuoveredaplc = new ArrayList();
					foreach (Variable v in prog.Variables)
					{
						if (v is MemoryVariable)
							if (((v.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE) && v.StructureName == structure.Name)
							{
								rimuoveredaplc.Add(v);
							}
					}

					foreach (MemoryVariable mv in rimuoveredaplc)
					{
						plc.Deallocate(mv, mv.Type);
						prog.Variables.Remove(mv);
						plc.RemoveVariableProgramReference(mv, prog);
						// Program variables are added to the PLC-level list, so the PLC-wide
						// reference removal after the loop covers them too.
						rimuovere.Add(mv);
					}
				}


				if (rimuovere.Count > 0)
				{
					plc.RemoveVariableProgramReference(rimuovere);
					plc.Save();
				}
			}

			Structures.Remove(structure);
		}

		/// <summary>
		/// Uses the same match as GetCompatibleStructure but reports the name. structname is empty
		/// when nothing matches.
		/// </summary>
		public bool ExistsCompatibleStructure(StructType strtocampare, out string structname)
		{
			structname = "";
			foreach (StructType str in Structures)
			{
				if (str.IsEqual(strtocampare))
				{
					structname = str.Name;
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Reports unsaved edits in stages. It checks the change flags first, then compares the
		/// project byte by byte with the copy on disk, then does the same for each PLC folder
		/// listed in m_PLCOpened, and finally asks the supervision project. A true from the flags
		/// also clears them, so the next call goes on to the disk comparisons.
		/// </summary>
		public bool IsChanged()
		{
			if (IsAbsolutelyChanged == true)
			{
				IsAbsolutelyChanged = false;
				return true;
			}

			FileStream f = new FileStream(FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
			LorleLor.Serialization.BinarySerializer binser = new LorleLor.Serialization.BinarySerializer();

			// The saved copy is deserialized and then serialized again alongside this object, so
			// both byte arrays come from the same serializer run in memory.
			Project p1 = (Project)binser.Deserialize(f);
			f.Close();

			MemoryStream m1 = new MemoryStream();
			MemoryStream m2 = new MemoryStream();

			LorleLor.Serialization.BinarySerializer binser1 = new LorleLor.Serialization.BinarySerializer();

			binser1.Serialize(m1, p1);
			binser1.Serialize(m2, this);

			m1.Position = 0;
			m2.Position = 0;

			// GetBuffer returns the stream's whole internal array, which can be longer than the
			// data written. The arrays are compared exactly as returned.
			byte[] buff1 = m1.GetBuffer();
			byte[] buff2 = m2.GetBuffer();

			m1.Close();
			m2.Close();

			if (buff1.Length != buff2.Length) return true;

			for (int i = 0; i < buff1.Length; i++)
			{
				if (buff1[i] != buff2[i]) return true;
			}

			DirectoryInfo d = new DirectoryInfo(this.Path);
			DirectoryInfo[] c = d.GetDirectories();
			FileInfo plcCfg;

			for (int i = 0; i < c.Length; i++)
			{
				// Only PLC folders whose full path is a key in m_PLCOpened are compared. The PLC
				// loaded from disk is matched to the in-memory one by Name.
				if (m_PLCOpened.ContainsKey(c[i].FullName))
				{
					plcCfg = new FileInfo(c[i].FullName + "\\" + "Plc.cfg");
					if (plcCfg.Exists == true)
					{
						PLC plc = new PLC();
						PLC.Load(plcCfg.FullName, out plc);
						foreach (PLC plcop in PLCs)
						{
							if (plcop.Name == plc.Name)
							{
								m1 = new MemoryStream();
								m2 = new MemoryStream();

								LorleLor.Serialization.BinarySerializer binser2 = new LorleLor.Serialization.BinarySerializer();

								binser2.Serialize(m1, plcop);
								binser2.Serialize(m2, plc);

								m1.Position = 0;
								m2.Position = 0;

								buff1 = m1.GetBuffer();
								buff2 = m2.GetBuffer();

								m1.Close();
								m2.Close();

								if (buff1.Length != buff2.Length) return true;

								for (int ii = 0; ii < buff1.Length; ii++)
								{
									if (buff1[ii] != buff2[ii]) return true;
								}
							}
						}
					}
				}
			}

			if ((WPFProject != null) && (WPFProject.IsChanged() == true)) return true;


			return false;
		}

		/// <summary>
		/// Linear search of the shared variables by ID; returns null when the ID is absent.
		/// </summary>
		public SharedMemoryVariable GetSharedVariableByID(int ID)
		{
			foreach (SharedMemoryVariable smv in this.SharedVariables.Variables)
			{
				if (smv.ID == ID) return smv;
			}
			return null;
		}

		/// <summary>
		/// Searches only the shared variables, with a case-sensitive name match. PLC and program
		/// variables are not considered.
		/// </summary>
		public Variable GetVariableByName(string name)
		{
			foreach (SharedMemoryVariable smv in this.SharedVariables.Variables)
			{
				if (smv.Name == name) return smv;
			}
			return null;
		}

		/// <summary>
		/// Renames the structure reference in every variable typed with it: shared, PLC-level and
		/// program-level. Each program and each PLC is saved as it is visited, and the method ends
		/// with a full Project.Save, which also makes a backup. The StructType entry's own name is
		/// not changed here.
		/// </summary>
		public void ModifyStructure(string oldname, string newname)
		{
			foreach (Variable v in this.SharedVariables.Variables)
			{
				if (((v.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE) && v.StructureName == oldname)
				{
					v.StructureName = newname;
				}
			}

			foreach (PLC plc in this.PLCs)
			{
				foreach (Variable v in plc.Variables)
				{
					if (((v.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE) && v.StructureName == oldname)
					{
						v.StructureName = newname;
					}
				}

				foreach (Program prog in plc.GetAllPrograms())
				{
					foreach (Variable v in prog.Variables)
					{
						if (((v.Type & Pin.Types.STRUCTURE) == Pin.Types.STRUCTURE) && v.StructureName == oldname)
						{
							v.StructureName = newname;
						}
					}
					prog.Save();
				}
				plc.Save();

			}

			Project.Save(this);
			return;
		}
		/// <summary>
		/// Builds a project from a .prj path. The binary file is read whole into memory and closed
		/// before deserializing, and Name and Path then come from the path itself. Failures in
		/// deserializing, PLC loading or the supervision projects are rethrown. Failures in panels,
		/// areas, sensors, trends and script are swallowed, while historians and touch panels fall
		/// back to empty configurations.
		/// </summary>
		public static void Load(string filename, out Project project)
		{
			try
			{
				FileStream f = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite);
				byte[] bbuff = new byte[f.Length];
				f.Read(bbuff, 0, bbuff.Length);
				f.Close();

				MemoryStream m = new MemoryStream(bbuff);


				LorleLor.Serialization.BinarySerializer binser = new LorleLor.Serialization.BinarySerializer();

				project = (Project)binser.Deserialize(m);
				project.Name = System.IO.Path.GetFileNameWithoutExtension(filename);

				project.Path = System.IO.Path.GetDirectoryName(filename);

				DirectoryInfo d = new DirectoryInfo(project.Path);

				DirectoryInfo[] c = d.GetDirectories();

				FileInfo plcCfg;
				// Every direct subfolder containing a Plc.cfg becomes a PLC linked back to this
				// project. Subfolders without that file are ignored.
				for (int i = 0; i < c.Length; i++)
				{
					plcCfg = new FileInfo(c[i].FullName + "" + "\\" + "Plc.cfg");
					if (plcCfg.Exists == true)
					{
						PLC plc = new PLC();
						PLC.Load(plcCfg.FullName, out plc);
						plc.Project = project;
						project.PLCs.Add(plc);
					}
				}

				FileInfo fipanel = new FileInfo(d.FullName + "" + "\\Panels.pan");
				// Panels are replaced only when Panels.pan exists and reads without error.
				// Otherwise the list that came with the project stays.
				if (fipanel.Exists == true)
				{
					try
					{
						List<OperatorPanel> panels = OperatorPanelCotainer.Load(fipanel.FullName);
						project.Panels = panels;
					}
					catch
					{
					}
				}

			
				try
				{
					project.AreasConfiguration = PLCSketch.AreasConfiguration.Load(d.FullName + "" + "\\Areas.xml");
                    List<string> areas = project.AreasConfiguration.GetAreasList();
                    // The loaded area list is passed to the main form's property editor through
                    // MainForm.WPF.
                    MainForm.WPF(() => App.MainForm.PropertyEditor.SetAreas(areas));
				}
				catch { }


				// CheckUpdate runs on the Supervision folder before the project is opened. If
				// loading fails, a new project is created at the same path.
				SelriVo.Designer.EditorHelper.CheckUpdate(project.Path + "" + "\\Supervision");
				if (SelriVo.Designer.EditorHelper.LoadProject(project.Path + "" + "\\Supervision" + "\\Scada45.csproj"))
				{
					project.WPFProject = SelriVo.Designer.EditorHelper.CurrentProject;
				}
				else
				{
					if (SelriVo.Designer.EditorHelper.CreateNewProject(project.Path + "" + "\\Supervision" + "\\Scada45.csproj"))
					{
						project.WPFProject = SelriVo.Designer.EditorHelper.CurrentProject;
					}
				}

				SelriVo.Designer.EditorHelper.CheckSLUpdate(project.Path + "" + "\\Supervision\\Silverlight");
				if (SelriVo.Designer.EditorHelper.LoadSLProject(project.Path + "" + "\\Supervision\\Silverlight" + "\\ScadaWeb45.csproj"))
				{
					project.SLProject = SelriVo.Designer.EditorHelper.CurrentSLProject;
				}
				else
				{
					// A newly created Silverlight project is synchronized from the supervision
					// project. A loaded one is used as it is.
					if (SelriVo.Designer.EditorHelper.CreateNewSLProject(project.Path + "" + "\\Supervision\\Silverlight" + "\\ScadaWeb45.csproj"))
					{
						project.SLProject = SelriVo.Designer.EditorHelper.CurrentSLProject;
						project.WPFProject.Syncro(project.SLProject);
					}
				}

				// Cleared here, after WPFProject is attached, so the setter also resets the
				// supervision project's flag. This way the assignments made during loading do not
				// count as edits.
				project.IsAbsolutelyChanged = false;

				//carico i sensori all'inizio per poterli assegnare ai canali
				try
				{
					// Global sensors are loaded before the project sensors, and both before the
					// trend configuration is read.
					App.LoadEUs();
					project.LoadEUs();
				}
				catch
				{
				}

				try
				{
					// The same TrendsNamespace instance is given to the supervision project, so a
					// change made through either one is seen by the other.
					project.DataLogger = TrendsNamespace.Load(project.Path + "" + "\\datalogger.xml");
					if ((project.WPFProject) != null)
					{
						project.WPFProject.DataLogger = project.DataLogger;
					}
				}
				catch
				{
				}

				try
				{
					project.Historians = HistorianConfiguration.Load(project.Path + "" + "\\Historian.xml");
					if ((project.WPFProject) != null)
					{
						project.WPFProject.Historians = project.Historians;
					}
				}
				catch
				{
					project.Historians = new HistorianConfiguration();
				}
	

				try
				{
					project.TouchPanels = TouchPanelsConfiguration.Load(project.Path + "" + "\\touchpanels.xml");
				}
				catch
				{
					project.TouchPanels = new TouchPanelsConfiguration();
				}

				try
				{
					project.Script = "";
					// Reset first, so a missing script.cs leaves an empty script instead of any
					// earlier text.
					if (File.Exists(project.Path + "" + "\\script.cs"))
					{
						project.Script = File.ReadAllText(project.Path + "" + "\\script.cs");
					}
				}
				catch
				{
				}
			}
			catch (Exception ex) { throw ex; }
		}

		//metodo utilizzato in fase di caricamento del progetto per caricare i sensori custom, richiamato dal metodo load(project) del project
		internal void LoadEUs()
		{
            // Reloads the custom sensors. It clears ProjectEUs, creates the Sensori folder if
            // missing, and loads every *.SEN file in it, marking each as a project sensor and
            // adding it to both ProjectEUs and App.EUs. A file that fails to load is skipped, and
            // App.EUs is not cleared here.
            try
            {
                ProjectEUs.Clear();

                DirectoryInfo d = new DirectoryInfo(this.Path + @"\" + "Sensori");

                if (!d.Exists)
                {
                    d.Create();
                }

                foreach (FileInfo f in d.GetFiles("*.SEN"))
                {
                    try
                    {
                        EU eu = EU.Load(f.FullName);
                        eu.CustomProjectEU = true;
                        ProjectEUs.Add(eu);
                        App.EUs.Add(eu);
                    }
                    catch
                    {

                    }
                }
            }
            catch
            {
            }


		}

		/// <summary>
		/// Builds the shared-area message table as consecutive 14-byte records and returns their
		/// count in messages. It writes one record per PLC owning shared variables other than the
		/// master. Master copy records follow when any of those were written, then PC copy records
		/// when the master owns a shared variable. Limit breaches add errors through App.AddError
		/// but never stop the build. With no shared variables the array comes back all zero and
		/// messages is 0.
		/// </summary>
		public byte[] CreateSharedBuffer(out int messages, int mastersharedaddress, int memorycapacity)
		{
			messages = 0;
			// 672 bytes holds 48 whole 14-byte records.
			byte[] ToRet = new byte[672];
			byte[] editBuffer = new byte[14];
			byte[] b;

			ArrayList pcodes = new ArrayList();
			int pcount = 0;

			int min = 255, max = 0;
			bool mastershared = false;
			// First pass: finds the distinct source codes, their lowest and highest values, and
			// whether the master PLC owns any shared variable.
			foreach (SharedMemoryVariable v in SharedVariables.Variables)
			{
				if (CompilerSettings.MasterPLCCode == v.Source) mastershared = true;

				if (pcodes.Contains(v.Source) == false)
				{
					pcodes.Add(v.Source);
					if (v.Source < min) min = v.Source;
					if (v.Source > max) max = v.Source;
					pcount++;
				}
			}
			// Cleared so the second pass can reuse the list to write one record per source.
			pcodes.Clear();

			if (pcount == 0) return ToRet;

			if (pcount > CompilerSettings.SharedAreaMaxPLC)
			{
				App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXPLC")));
			}
			// The codes must also span no more than SharedAreaMaxPLC values. For example, sources
			// 2 and 9 with a maximum of 4 give 9-2+1 = 8 > 4, which raises an error even though
			// only two PLCs take part.
			if (max - min + 1 > CompilerSettings.SharedAreaMaxPLC)
			{
				App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXPLCRANGE")));
			}

			// The area needs one slot per PLC plus one more. A maximum of 4 PLCs with 64-byte
			// slots needs 5*64 = 320 bytes of memorycapacity.
			if ((1 + (CompilerSettings.SharedAreaMaxPLC)) * CompilerSettings.SharedAreaSlotSize > memorycapacity)
			{
				App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXMEMORYCAPACITY")));
			}

			foreach (SharedMemoryVariable v in SharedVariables.Variables)
			{

				// The master PLC gets no record of its own in this pass.
				if (pcodes.Contains(v.Source) == false && CompilerSettings.MasterPLCCode != v.Source)
				{
					pcodes.Add(v.Source);

					// write messages
					editBuffer[0] = 8;							//command word  0x0004 -> PVAR_OUT TO XY , 0x0008 -> PVAR_IN FROM XY
					editBuffer[1] = v.Source;										//port
					editBuffer[2] = 101;						//CPU from which recover data  	(here is CURRENT CPU)
					// DA NOTA posizione 0x65 -> aggiornato


					b = BitConverter.GetBytes(mastersharedaddress);
					// Only the three lowest bytes of each address are stored, in BitConverter's
					// byte order (low byte first on little-endian machines). An address above 24
					// bits loses its top byte.
					editBuffer[3] = b[0];
					editBuffer[4] = b[1];
					editBuffer[5] = b[2];						//OFFSET SHARED AREA OF CURRENT		(HERE IS 00000000 = WE'RE IN FIRST 1024 MODULUS)

					editBuffer[6] = (byte)CompilerSettings.SharedAreaSlotSize;

					//  + IT'S THE DESTINATION OFFSET IN A PLC THAT LOOK FOR A SPECIFIC ADRESS e.g 0x100 if port 1, 0x200 if port 2, 0x264 if port 3, etc.
					b = BitConverter.GetBytes(mastersharedaddress + (v.Source - this.CompilerSettings.SharedAreaFirstPLC + 1 + 1) * this.CompilerSettings.SharedAreaSlotSize);
					// The destination is base + (Source - SharedAreaFirstPLC + 2) * slot. With
					// base 0, first PLC 1, slot 64 and source 3, this gives (3-1+2)*64 = 256.
					editBuffer[7] = b[0];						//OFFSET SHARED AREA READ FROM CPU PORT1
					editBuffer[8] = b[1];						//IN THIS SAMPLE WILL BE AN ADRESS $200
					editBuffer[9] = b[2];						//TO READ FROM DESIGNED PLC

					editBuffer[10] = 0;     //dal secondo byte in poi e il numero di bit a 0, ovvero non fa la write da un area, ma la linka e basta
					editBuffer[11] = 0;
					editBuffer[12] = 0;
					editBuffer[13] = 0;

					// Each record is copied to offset messages*14, so messages counts the records
					// written and is also the value handed back.
					Array.Copy(editBuffer, 0, ToRet, messages * editBuffer.Length, editBuffer.Length);
					messages++;
					// The check runs after the count is raised, so exactly SharedAreaMaxMessages
					// records pass and one more raises the error.
					if (messages > CompilerSettings.SharedAreaMaxMessages)
					{
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXMESSAGES")));
					}
				}
			}

			int darearecuperare = 0;
			int recuperati = 0;
			int adarecuperare = 0;
			bool ssetup = false;

			// Area Scambio Master - leggo PVAR1..n negli altri area scambi
			if (messages > 0)
			{
				while (ssetup == false)
				{
					// Each master record moves min(200, span) bytes, where the span is SlotSize *
					// (max - SharedAreaFirstPLC + 1). With slot 100, first PLC 1 and max 3, the
					// span is 300. This gives two records of 200 bytes at offsets 0 and 200, and
					// the loop ends at 400 >= 300.
					darearecuperare = Math.Min(200, (CompilerSettings.SharedAreaSlotSize * (max - CompilerSettings.SharedAreaFirstPLC + 1)));

					// A zero span ends the loop before any record is written.
					if (darearecuperare == 0) break;

					recuperati += darearecuperare; //200

					editBuffer[0] = 6;							//command word  0x0006 = PVAR_IN/PVAR_OUT FROM/TO CPU THIS
					editBuffer[1] = 0;							//port
					editBuffer[2] = 103;						//CPU from which recover data

					// Source and destination are both base + 2*slot + offset.
					b = BitConverter.GetBytes(mastersharedaddress + 2 * this.CompilerSettings.SharedAreaSlotSize + adarecuperare); //0x000/0x200
					editBuffer[3] = b[0];
					editBuffer[4] = b[1];
					editBuffer[5] = b[2];						//OFFSET SHARED AREA OF CURRENT		(HERE IS 00000000 = WE'RE IN FIRST 1024 MODULUS)

					editBuffer[6] = (byte)darearecuperare;			//BYTES N TO RECOVER


					// + IT'S THE DESTINATION OFFSET IN A PLC THAT LOOK FOR A SPECIFIC ADRESS e.g 0x100 if port 1, 0x200 if port 2, 0x264 if port 3, etc.
					b = BitConverter.GetBytes(mastersharedaddress + this.CompilerSettings.SharedAreaSlotSize * 2 + adarecuperare);//0x200/0x400
					editBuffer[7] = b[0];						//OFFSET SHARED AREA DESTINATION
					editBuffer[8] = b[1];						//IN THIS SAMPLE WILL BE AN ADRESS $200
					editBuffer[9] = b[2];						//TO READ FROM DESIGNED PLC 

					editBuffer[10] = 0;
					editBuffer[11] = 0;
					editBuffer[12] = 0;
					editBuffer[13] = 0;

					Array.Copy(editBuffer, 0, ToRet, messages * editBuffer.Length, editBuffer.Length);
					messages++;
					if (messages > CompilerSettings.SharedAreaMaxMessages)
					{
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXMESSAGES")));
					}

					adarecuperare += darearecuperare;
					ssetup = recuperati >= (CompilerSettings.SharedAreaSlotSize * (max - CompilerSettings.SharedAreaFirstPLC + 1));
				}
			}

			//  Area Scambio PC - leggo tutte le PVAR1..n dall'Area Scambio Master
			if (mastershared)
			{
				ssetup = false;
				darearecuperare = 0;
				adarecuperare = 0;
				recuperati = 0;

				while (ssetup == false)
				{

					// The PC copy covers one slot in chunks of at most 200, the last one capped to
					// what is left. Slot 256 gives 200 then 56, and the loop stops at 256 >= 256.
					// With slot 0 it runs once with length 0.
					darearecuperare = Math.Min(200, CompilerSettings.SharedAreaSlotSize - recuperati);

					recuperati += darearecuperare; //200

					editBuffer[0] = 6;							//command word  0x0006 = PVAR_IN/PVAR_OUT FROM/TO CPU THIS
					editBuffer[1] = 0;							//port
					editBuffer[2] = 103;						//CPU from which recover data

					// Reads from base + slot + offset and writes to base + offset, so one slot is
					// copied down to the start of the area.
					b = BitConverter.GetBytes(mastersharedaddress + this.CompilerSettings.SharedAreaSlotSize + adarecuperare); //0x000/0x200
					editBuffer[3] = b[0];
					editBuffer[4] = b[1];
					editBuffer[5] = b[2];						//OFFSET SHARED AREA OF CURRENT		(HERE IS 00000000 = WE'RE IN FIRST 1024 MODULUS)

					editBuffer[6] = (byte)darearecuperare;			//BYTES N TO RECOVER


					// + IT'S THE DESTINATION OFFSET IN A PLC THAT LOOK FOR A SPECIFIC ADRESS e.g 0x100 if port 1, 0x200 if port 2, 0x264 if port 3, etc.
					b = BitConverter.GetBytes(mastersharedaddress + adarecuperare);//getbuffer from offset 0x000
					editBuffer[7] = b[0];						//OFFSET SHARED AREA DESTINATION
					editBuffer[8] = b[1];						//IN THIS SAMPLE WILL BE AN ADRESS $200
					editBuffer[9] = b[2];						//TO READ FROM DESIGNED PLC 

					editBuffer[10] = 0;
					editBuffer[11] = 0;
					editBuffer[12] = 0;
					editBuffer[13] = 0;

					Array.Copy(editBuffer, 0, ToRet, messages * editBuffer.Length, editBuffer.Length);
					messages++;
					if (messages > CompilerSettings.SharedAreaMaxMessages)
					{
						App.AddError(new Error(App.Resources.GetString("REBUILD_ERROR_SHAREDAREA_MAXMESSAGES")));
					}
					adarecuperare += darearecuperare;
					ssetup = recuperati >= CompilerSettings.SharedAreaSlotSize;
				}
			}
			return ToRet;
		}

		/// <summary>
		/// For each panel linked to the project, a fresh tree is generated with GeneratePanel and
		/// merged into the panel's root; unlinked panels are left as they are.
		/// PanelCompiler.CompilingPanel is set to the current panel before generation and keeps the
		/// last one afterwards.
		/// </summary>
		public void UpdatePanelTrees()
		{
			foreach (OperatorPanel panel in this.Panels)
			{
				if (panel.LinkToProject)
				{
					PanelCompiler.CompilingPanel = panel;
					OperatorPanel panelnuovo = new OperatorPanel();

					GeneratePanel(ref panelnuovo);

					panel.Merge(panelnuovo.Root);
				}
			}
		}

		#region HMI

		/// <summary>
		/// All HMI definitions. CreateDefaultHMI adds the tele HMI, and the tele helpers below
		/// choose HMIs by their UseTele flag.
		/// </summary>
		[BinSerializable(51)]
		public ArrayList HMIs;

		/// <summary>
		/// Refreshes every HMI. Third-party exports only get new XAML on their existing nodes. The
		/// others receive a newly generated tree merged into theirs, built by PLC or by function
		/// according to Organization. A tele HMI is emptied first, so its merge starts from a bare
		/// root.
		/// </summary>
		public void UpdateHMITrees()
		{
			foreach (HMI hmi in this.HMIs)
			{
				if (hmi.ExportType == HMI.ExportTypes.THIRD_PART)
				{
					CreateXamlCode(hmi);
				}
				else
				{
					if (hmi.UseTele == true)  hmi.Root.Nodes.Clear();// use tele always recompile all

					if (hmi.Organization == HMI.Organizations.PLC)
					{
						HMI hmiPlc = new HMI();
						hmiPlc.Organization = hmi.Organization;
						hmiPlc.ExportType = hmi.ExportType;
						GenerateHMIbyPLC(ref hmiPlc);

						hmi.Merge(hmiPlc);
					}

					if (hmi.Organization == HMI.Organizations.FUNCTION)
					{
						HMI hmiPlc = new HMI();
						hmiPlc.Organization = hmi.Organization;
						hmiPlc.ExportType = hmi.ExportType;
						// The function tree keeps the current root's view: a PAGELIST root asks
						// for a page tree, and anything else asks for an item list.
						GenerateHMIbyFunction(ref hmiPlc, hmiPlc.ExportType, (hmi.Root.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

						hmi.Merge(hmiPlc);
					}
				}
			}
		}

		private void CreateXamlCode(HMI h)
		{
			CreateXamlCodeRecursive(h.Root);
		}

		/// <summary>
		/// Walks the tree depth first and writes Xaml on analog and digital leaves. Other node
		/// kinds are left alone.
		/// </summary>
		private void CreateXamlCodeRecursive(HMINode node)
		{
			if (node is HMINodeGroup)
			{
				foreach (HMINode child in (node as HMINodeGroup).Nodes) CreateXamlCodeRecursive(child);
				return;
			}

			if (node is HMIAnalogNode)
			{
				HMIAnalogNode n = node as HMIAnalogNode;

				if (node.AccessRights == HMI.AccessRights.READ_WRITE)
				{
					// Passing the literal "{0}" keeps a {0} placeholder in the result. Digits 0
					// gives format 0 and Digits 2 gives 0.00, and invariant culture writes min and
					// max with a decimal point.
					node.Xaml = string.Format(System.Globalization.NumberFormatInfo.InvariantInfo, SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.floateditparameter, node.Remark), "{0}", n.EU, n.Digits == 0 ? "0" : "0." + new string('0', n.Digits), n.MinFormulaValue, n.MaxFormulaValue);
				}
				else
				{
					node.Xaml = string.Format(System.Globalization.NumberFormatInfo.InvariantInfo, SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.floatlabelparameter, node.Remark), "{0}", n.EU, n.Digits == 0 ? "0" : "0." + new string('0', n.Digits), n.MinFormulaValue, n.MaxFormulaValue);
				}

				return;
			}

			if (node is HMIDigitalNode)
			{
				HMIDigitalNode n = node as HMIDigitalNode;

				// Read-only digital nodes get a plain label without texts. Any other access right
				// gets a label carrying OneText and ZeroText.
				if (n.AccessRights == HMI.AccessRights.READABLE)
				{
					n.Xaml = SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.boollabelparameter, n.Remark);
					return;
				}
				n.Xaml = string.Format(SelriVo.Designer.XamlCreator.GetParametrizedXaml(SelriVo.Designer.XamlCreator.ObjType.booleantextlabelparameter, n.Remark), "{0}", n.OneText, n.ZeroText);
				return;
			}
		}

		/// <summary>
		/// Adds one group per PLC to hmi.Root, lets the PLC fill it, stamps the group's protocol on
		/// it and everything below, and finally sorts the root's children. Group names carry the
		/// code as two hex digits: code 10 gives PLC_0AH, or Slave_0AH for a DDCCompact that
		/// reports itself as slave.
		/// </summary>
		public void GenerateHMIbyPLC(ref HMI hmi)
		{
			foreach (PLC p in PLCs)
			{
				HMINodeGroup h = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				
				if (p is DDCCompact)
				{
					if ((p as DDCCompact).IsSlave() == true)
					{
						h.Name = string.Format("Slave_{0:X2}H", p.Code);
					}
				}

				hmi.Root.AddNode(h);
				h.Parent = null;
				h.SamplingTime = p.ScadaChannel;
				p.GenerateHMIbyPLC(ref h, ref hmi, hmi.ExportType);

				// The protocol is applied after the PLC has filled the group, so every node the
				// PLC added inherits it. PLC kinds other than StandAlonePLC and DDCWce keep
				// whatever protocols their nodes came with.
				if ((p is StandAlonePLC) && (hmi.Root != null))
				{
					SetProtocolToGroup(h, HMINode.Protocols.DRIVER_EZ80);
				}

				if ((p is DDCWce) && (hmi.Root != null))
				{
					// trovo a che canale sta
					if ((((p as DDCWce).IPAddress) != null) && (((p as DDCWce).IPAddress) != ""))
					{
						// A non-empty IP address selects the over-IP driver; a null or empty one
						// selects the serial driver.
						SetProtocolToGroup(h, HMINode.Protocols.DRIVER_SELRIVOOVERIP);
					}
					else
					{
						SetProtocolToGroup(h, HMINode.Protocols.DRIVER_SELRIVOOVERSERIAL);
					}
				}
			}

			hmi.Root.Nodes.Sort();
		}
		/// <summary>
		/// Sets the protocol on the node and, for groups, recursively on every descendant.
		/// </summary>
		private void SetProtocolToGroup(HMINode node, HMINode.Protocols protocol)
		{
			node.Protocol = protocol;
			if (node is HMINodeGroup)
			{
				foreach (HMINode child in (node as HMINodeGroup).Nodes)
				{
					SetProtocolToGroup(child, protocol);
				}
			}
		}

		/// <summary>
		/// Builds an HMI tree by function rather than by PLC. It contains a settings group with
		/// clock and diagnostics per PLC, input and output groups, regulation, on-off and timer
		/// groups from FBD blocks, and then local variables, global variables and alarms. page only
		/// picks the root's view type; every inner group is set to item list.
		/// </summary>
		public void GenerateHMIbyFunction(ref HMI hmi, HMI.ExportTypes exporttype, bool page)
		{

			if (page)
			{
				hmi.Root.DisplayViewType = HMINode.DisplayViewTypes.PAGELIST;
			}
			else
			{
				hmi.Root.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
			}

			HMINodeGroup groupsetting = new HMINodeGroup(App.Resources.GetString("STRING_HMI_SETTINGS"));
			hmi.Root.AddNode(groupsetting);
			groupsetting.DisplayString = HMI.CreateDisplayString("", groupsetting.Name, hmi.Root.DisplayViewType);

			//PLC
			HMINodeGroup groupplc;
			foreach (PLC p in this.PLCs)
			{
				groupsetting.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				groupplc = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				groupplc.DisplayString = groupplc.Name;
				groupsetting.AddNode(groupplc);

				groupplc.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;



				HMINodeGroup clockgroup = new HMINodeGroup(App.Resources.GetString("STRING_HMI_DATETIMEGROUP"));
				clockgroup.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				clockgroup.DisplayString = clockgroup.Name;
				groupplc.AddNode(clockgroup);
				p.GenerateClockHMINodeforDisplay(ref clockgroup);

				HMINodeGroup diagnosticgroup = new HMINodeGroup(App.Resources.GetString("STRING_HMI_DIAGNOSTICGROUP"));
				diagnosticgroup.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				diagnosticgroup.DisplayString = diagnosticgroup.Name;
				p.GenerateDiagnosticHMINode(ref diagnosticgroup, false);
				groupplc.AddNode(diagnosticgroup);

			}
			//IO
			HMINodeGroup groupinputs;
			HMINodeGroup groupadc;
			HMINodeGroup groupdi;
			HMINodeGroup groupoutputs;
			HMINodeGroup groupdac;
			HMINodeGroup groupdo;
			HMINodeGroup groupdacmanual;
			HMINodeGroup groupdomanual;

			// Each PLC adds its own Inputs group and Outputs group under the root, so two PLCs
			// give two of each, and each one holds a single PLC group.
			foreach (PLC p in this.PLCs)
			{
				groupsetting.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				groupplc = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				groupplc.DisplayString = groupplc.Name;


				//input
				groupinputs = new HMINodeGroup(App.Resources.GetString("STRING_HMI_INPUTS"));
				hmi.Root.AddNode(groupinputs);
				groupinputs.AddNode(groupplc);

				groupinputs.DisplayString = groupinputs.Name;
				groupinputs.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;

				groupadc = new HMINodeGroup(App.Resources.GetString("STRING_HMI_ADCS"));
				groupplc.AddNode(groupadc);
				groupadc.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				groupadc.DisplayString = HMI.CreateDisplayString("", groupadc.Name, hmi.Root.DisplayViewType);
				p.GenerateHMIGetADC(ref groupadc, false, exporttype, (groupadc.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

				groupdi = new HMINodeGroup(App.Resources.GetString("STRING_HMI_DIS"));
				groupplc.AddNode(groupdi);
				groupdi.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				groupdi.DisplayString = HMI.CreateDisplayString("", groupdi.Name, hmi.Root.DisplayViewType);
				p.GenerateHMIGetDIs(ref groupdi, false, exporttype, (groupdi.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));


				//output
				groupsetting.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				groupplc = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				groupplc.DisplayString = groupplc.Name;

				groupoutputs = new HMINodeGroup(App.Resources.GetString("STRING_HMI_OUTPUTS"));
				hmi.Root.AddNode(groupoutputs);
				groupoutputs.AddNode(groupplc);

				groupoutputs.DisplayString = groupoutputs.Name;
				groupoutputs.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;

				groupdac = new HMINodeGroup(App.Resources.GetString("STRING_HMI_DACS"));
				groupplc.AddNode(groupdac);
				groupdac.DisplayString = groupdac.Name;
				groupdac.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				p.GenerateHMIGetDAC(ref groupdac, false, exporttype, (groupdac.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

				groupdo = new HMINodeGroup(App.Resources.GetString("STRING_HMI_DOS"));
				groupplc.AddNode(groupdo);
				groupdo.DisplayString = groupdo.Name;
				groupdo.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				p.GenerateHMIGetDOs(ref groupdo, false, exporttype, (groupdo.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

				HMINodeGroup groupoutputsmanual = new HMINodeGroup(App.Resources.GetString("STRING_HMI_MANOUTPUTS"));
				groupoutputsmanual.Export = false;//nao voglio scattano un sacco di allarmi
				groupplc.AddNode(groupoutputsmanual);
				groupoutputsmanual.DisplayString = groupoutputsmanual.Name;
				groupoutputsmanual.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;

				groupdacmanual = new HMINodeGroup(App.Resources.GetString("STRING_HMI_MANDACS"));
				groupdacmanual.Export = false;
				groupoutputsmanual.AddNode(groupdacmanual);
				groupdacmanual.DisplayString = groupdacmanual.Name;
				groupdacmanual.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				p.GenerateHMIGetDACManual(ref groupdacmanual, false, (groupdacmanual.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

				groupdomanual = new HMINodeGroup(App.Resources.GetString("STRING_HMI_MANDOS"));
				groupoutputsmanual.AddNode(groupdomanual);
				groupdomanual.Export = false;
				groupdomanual.DisplayString = groupdomanual.Name;
				groupdomanual.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				p.GenerateHMIGetDOManual(ref groupdomanual, false, (groupdomanual.DisplayViewType == HMINode.DisplayViewTypes.PAGELIST));

			}

			//FUNCTION

			foreach (PLC p in this.PLCs)
			{
				// Declared inside the PLC loop, so each PLC with matching blocks gets its own
				// regulation, on-off and timer groups under the root. Each group is created when
				// that PLC's first block of that kind turns up.
				HMINodeGroup groupregulations = null;
				HMINodeGroup grouponoffs = null;
				HMINodeGroup grouptimers = null;

				foreach (Program prg in p.GetAllPrograms())
				{
					if (prg is FBDProgram)
					{
						foreach (Diagram d in ((FBDProgram)prg).Diagrams)
						{
							foreach (Block b in d.Blocks)
							{
								HMINodeGroup bgroup = (b as SketchBlock).GenerateHMINode(p, false, hmi.ExportType);
								if (bgroup != null)
								{

									// Nodes in none of these categories are dropped. PONOFFSA
									// nodes join the on-off group.
									if (bgroup.Category == HMI.Categories.PID_NODE || bgroup.Category == HMI.Categories.RONOFF_NODE || bgroup.Category == HMI.Categories.COMPENSATOR_NODE)
									{
										if (groupregulations == null)
										{
											groupregulations = new HMINodeGroup(App.Resources.GetString("STRING_HMIREGULATION_GROUP"));
											groupregulations.DisplayString = groupregulations.Name;
											hmi.Root.AddNode(groupregulations);
										}

										
										groupregulations.AddNode(bgroup);
									}

									if (bgroup.Category == HMI.Categories.PONOFF_NODE || bgroup.Category == HMI.Categories.PONOFFSA_NODE)
									{
										if (grouponoffs == null)
										{
											grouponoffs = new HMINodeGroup(App.Resources.GetString("STRING_HMIPONOFF_GROUP"));
											grouponoffs.DisplayString = grouponoffs.Name;
											hmi.Root.AddNode(grouponoffs);
										}
										
										grouponoffs.AddNode(bgroup);
									}

									if (bgroup.Category == HMI.Categories.TIMER_NODE)
									{
										if (grouptimers == null)
										{
											grouptimers = new HMINodeGroup(App.Resources.GetString("STRING_HMITIMER_GROUP"));
											grouptimers.DisplayString = grouptimers.Name;
											hmi.Root.AddNode(grouptimers);
										}
										
										grouptimers.AddNode(bgroup);
									}
								}
							}
						}
					}
				}
			}
			//variabili

			HMINodeGroup currentplcvariables = new HMINodeGroup(App.Resources.GetString("STRING_HMILOCALVARIABLES_GROUP"));
			HMINodeGroup globalvariables = new HMINodeGroup(App.Resources.GetString("STRING_HMIGLOBALVARIABLES_GROUP"));
			HMINodeGroup alarmsgroup = new HMINodeGroup(App.Resources.GetString("STRING_HMIALARMS_GROUP"));

			currentplcvariables.DisplayString = currentplcvariables.Name;
			globalvariables.DisplayString = globalvariables.Name;
			alarmsgroup.DisplayString = alarmsgroup.Name;

			hmi.Root.AddNode(currentplcvariables);
			hmi.Root.AddNode(globalvariables);
			hmi.Root.AddNode(alarmsgroup);



			//locali
			HMINodeGroup plcgroup;

			foreach (PLC p in this.PLCs)
			{
				currentplcvariables.DisplayViewType = HMINode.DisplayViewTypes.ITEMLIST;
				plcgroup = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				plcgroup.DisplayString = plcgroup.Name;
				currentplcvariables.AddNode(plcgroup);

				ArrayList programlist = p.GetAllPrograms();

				// Every PLC gets a local-variables group, and the PLC fills it from all of its
				// programs.
				p.GenerateHMIVariables(ref plcgroup, ref programlist, exporttype, false);
			}

			//globali

			HMINodeGroup plcgroup1;
			foreach (PLC p in this.PLCs)
			{
				plcgroup1 = null;

				plcgroup1 = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				plcgroup1.DisplayString = plcgroup1.Name;

				// Only memory variables that are neither ROM nor alarms can join. The PLC group is
				// added to the global group only when at least one of them produced a node.
				bool added = false;
				foreach (Variable v in p.Variables)
				{
					if (v is MemoryVariable && v.MemoryType != Variable.MemoryTypes.ROM && !(v is AlarmVariable))
					{
						HMINode n = v.GenerateHMINode(p, p.SchedulingMilliseconds(), exporttype, false);
						currentplcvariables.DisplayString = currentplcvariables.Name;

						if (n != null)
						{
							added = true;
							if (plcgroup1 == null) plcgroup1 = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));

							plcgroup1.AddNode(n);
						}

					}
				}
				if (added == true) globalvariables.AddNode(plcgroup1);
			}

			//allarmi

			HMINodeGroup plcgroupall;

			// Every PLC gets an alarms group, even one that stays empty.
			foreach (PLC p in this.PLCs)
			{
				plcgroupall = null;

				plcgroupall = new HMINodeGroup(string.Format("PLC_{0:X2}H", p.Code));
				plcgroupall.DisplayString = plcgroupall.Name;
				alarmsgroup.AddNode(plcgroupall);

				p.GenerateHMIGetAlarms(ref plcgroupall, false, exporttype, false);
			}
		}

        /// <summary>
        /// Builds the operator-panel menu: settings with security, service, support and
        /// diagnostics; per-PLC clock and diagnostic menus; inputs; outputs with manual outputs;
        /// function groups from FBD blocks; and variables and alarms. With a single PLC the PLC_xxH
        /// level is left out, and entries go straight into the parent group.
        /// </summary>
        public void GeneratePanel(ref OperatorPanel panel)
        {
            //SETTING
            GroupNode groupsetting = new GroupNode(App.Resources.GetString("STRING_HMI_SETTINGS"));
            panel.Root.AddNode(groupsetting);
            groupsetting.String = BaseNode.CreateDisplayString("", groupsetting.Name, panel.Root.DisplayViewType);

            //SECURITY
            GroupNode groupsecurity = new GroupNode(App.Resources.GetString("STRING_PANEL_SECURITYGROUP"));
            groupsecurity.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            groupsecurity.String = groupsecurity.Name;
            groupsecurity.AccessLevel = 0;
            panel.GenerateSecurityNode(ref groupsecurity);
            groupsetting.AddNode(groupsecurity);

            //SERVICE
            GroupNode groupservice = new GroupNode(App.Resources.GetString("STRING_PANEL_SERVICEGROUP"));
            groupservice.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            groupservice.String = groupservice.Name;
            groupservice.AccessLevel = 3;

            groupsetting.AddNode(groupservice);

            // The support group holds three entries with fixed text, each named from the same
            // resource string.
            GroupNode groupsupport = new GroupNode(App.Resources.GetString("STRING_PANEL_SUPPORTGROUP"));
            groupsupport.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
            groupsupport.String = groupsupport.Name;
            groupsupport.AccessLevel = 0;
            groupsetting.AddNode(groupsupport);

            GroupNode groupsupport1 = new GroupNode(App.Resources.GetString("STRING_PANEL_SUPPORTGROUP"));
            groupsupport1.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
            groupsupport1.String = "   Example Automation Ltd   Via Esempio, 1 (XX)";
            groupsupport1.AccessLevel = 0;
            groupsupport.AddNode(groupsupport1);

            GroupNode groupsupport2 = new GroupNode(App.Resources.GetString("STRING_PANEL_SUPPORTGROUP"));
            groupsupport2.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
            groupsupport2.String = "   www.automation.example      info@automation.example  ";
            groupsupport2.AccessLevel = 0;
            groupsupport.AddNode(groupsupport2);

            GroupNode groupsupport3 = new GroupNode(App.Resources.GetString("STRING_PANEL_SUPPORTGROUP"));
            groupsupport3.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
            groupsupport3.String = "Tel:00.00.00.000 (ra) ";
            groupsupport3.AccessLevel = 0;
            groupsupport.AddNode(groupsupport3);



            GroupNode groupdiagnostic = new GroupNode(App.Resources.GetString("STRING_PANEL_DIAGNOSTICGROUP"));
            groupdiagnostic.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            groupdiagnostic.String = groupdiagnostic.Name;
            groupdiagnostic.AccessLevel = 8;

            groupdiagnostic.AddNode(panel.CreateModuloSketchVersionMenu());
            groupdiagnostic.AddNode(panel.CreatePanelVersionMenu());
            groupdiagnostic.AddNode(panel.CreateRebuildVersionMenu());
            groupdiagnostic.AddNode(panel.CreateDownloadDateMenu());
            panel.GenerateDiagnosticNode(ref groupdiagnostic);

            groupservice.AddNode(groupdiagnostic);

            //PLC
            GroupNode groupplc;
            GroupNode groupdiagnosticplc;

            foreach (PLC p in this.PLCs)
            {
                if (PLCs.Count > 1)
                {
                    groupsetting.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                    groupplc = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    groupplc.String = groupplc.Name;
                    groupsetting.AddNode(groupplc);
                    groupplc.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                }
                else
                {
                    // With one PLC the clock group goes straight into settings and the PLC
                    // diagnostics straight into service.
                    groupplc = groupsetting;
                }

                if (PLCs.Count > 1)
                {
                    groupsetting.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                    groupdiagnosticplc = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    groupdiagnosticplc.String = groupdiagnosticplc.Name;
                    groupservice.AddNode(groupdiagnosticplc);
                    groupdiagnosticplc.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                }
                else
                {
                    groupdiagnosticplc = groupservice;
                }

                GroupNode clockgroup = new GroupNode(App.Resources.GetString("STRING_HMI_DATETIMEGROUP"));
                clockgroup.DisplayViewType = BaseNode.DisplayViewTypes.PAGELIST;
                clockgroup.String = clockgroup.Name;
                groupplc.AddNode(clockgroup);
                p.GenerateClockNodeforDisplay(ref clockgroup);

                GroupNode plcdiagnostic = new GroupNode(App.Resources.GetString("STRING_HMI_DIAGNOSTICGROUP"));
                plcdiagnostic.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                plcdiagnostic.String = plcdiagnostic.Name;
                plcdiagnostic.AccessLevel = 8;
                p.GenerateDiagnosticNodeforDisplay(ref plcdiagnostic);
                groupdiagnosticplc.AddNode(plcdiagnostic);
            }

            //INPUTS
            GroupNode groupinputs;
            GroupNode groupadc;
            GroupNode groupdi;

            groupinputs = new GroupNode(App.Resources.GetString("STRING_HMI_INPUTS"));
            panel.Root.AddNode(groupinputs);
            groupinputs.String = groupinputs.Name;
            groupinputs.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
            // OUTPUTS
            GroupNode groupoutputs;
            GroupNode groupdac;
            GroupNode groupdo;

            groupoutputs = new GroupNode(App.Resources.GetString("STRING_HMI_OUTPUTS"));
            panel.Root.AddNode(groupoutputs);
            groupoutputs.String = groupoutputs.Name;
            groupoutputs.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;

            foreach (PLC p in this.PLCs)
            {
                if (PLCs.Count > 1)
                {
                    groupplc = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    groupplc.String = groupplc.Name;
                    groupplc.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                    groupinputs.AddNode(groupplc);
                }
                else
                {
                    groupplc = groupinputs;
                }

                //adc
                groupadc = new GroupNode(App.Resources.GetString("STRING_HMI_ADCS"));
                groupplc.AddNode(groupadc);
                groupadc.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                groupadc.String = BaseNode.CreateDisplayString("", groupadc.Name, panel.Root.DisplayViewType);
                p.GenerateADCforDisplay(ref groupadc);

                //digital inputs
                groupdi = new GroupNode(App.Resources.GetString("STRING_HMI_DIS"));
                groupplc.AddNode(groupdi);
                groupdi.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                groupdi.String = BaseNode.CreateDisplayString("", groupdi.Name, panel.Root.DisplayViewType);
                p.GenerateDIforDisplay(ref groupdi);

                //DAC
                groupsetting.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                if (PLCs.Count > 1)
                {
                    groupplc = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    groupplc.String = groupplc.Name;
                    groupoutputs.AddNode(groupplc);
                }
                else
                {
                    groupplc = groupoutputs;
                }

                groupdac = new GroupNode(App.Resources.GetString("STRING_HMI_DACS"));
                groupplc.AddNode(groupdac);
                groupdac.String = groupdac.Name;
                groupdac.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                p.GenerateDACforDisplay(ref groupdac);

                groupdo = new GroupNode(App.Resources.GetString("STRING_HMI_DOS"));
                groupplc.AddNode(groupdo);
                groupdo.String = groupdo.Name;
                groupdo.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                p.GenerateDOforDisplay(ref groupdo);


                //manual output
                GroupNode groupoutputsmanual = new GroupNode(App.Resources.GetString("STRING_HMI_MANOUTPUTS"));
                groupoutputsmanual.Export = false;
                groupplc.AddNode(groupoutputsmanual);
                groupoutputsmanual.String = groupoutputsmanual.Name;
                groupoutputsmanual.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;

                GroupNode groupdacmanual = new GroupNode(App.Resources.GetString("STRING_HMI_MANDACS"));
                groupdacmanual.Export = false;
                groupoutputsmanual.AddNode(groupdacmanual);
                groupdacmanual.String = groupdacmanual.Name;
                groupdacmanual.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                p.GenerateDACManualforDisplay(ref groupdacmanual);

                GroupNode groupdomanual = new GroupNode(App.Resources.GetString("STRING_HMI_MANDOS"));
                groupoutputsmanual.AddNode(groupdomanual);
                groupdomanual.Export = false;
                groupdomanual.String = groupdomanual.Name;
                groupdomanual.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                p.GenerateDOManualforDisplay(ref groupdomanual);
            }




            //FUNCTIONS
            GroupNode groupregulation = null;
            // These groups are declared outside the PLC loop, so one group per function kind is
            // shared by all PLCs, with a PLC_xxH subgroup per PLC when there are several.
            GroupNode groupponoff = null;
            GroupNode grouptimer = null;
            GroupNode grouppump = null;

            foreach (PLC p in this.PLCs)
            {
                GroupNode plcfunction1 = null;
                GroupNode plcfunction2 = null;
                GroupNode plcfunction3 = null;
                GroupNode plcfunction4 = null;

                foreach (Program prg in p.GetAllPrograms())
                {
                    if (prg is FBDProgram)
                    {
                        foreach (Diagram d in ((FBDProgram)prg).Diagrams)
                        {
                            foreach (Block b in d.Blocks)
                            {
                                GroupNode bgroup = (b as SketchBlock).GenerateNodeforDisplay(p);
                                if (bgroup != null)
                                {
                                    if (bgroup.Category == BaseNode.Categories.PID_NODE || bgroup.Category == BaseNode.Categories.RONOFF_NODE || bgroup.Category == BaseNode.Categories.COMPENSATOR_NODE)
                                    {
                                        if (groupregulation == null)
                                        {
                                            groupregulation = new GroupNode(App.Resources.GetString("STRING_DISPLAYREGULATION_GROUP"));
                                            groupregulation.String = groupregulation.Name;
                                            panel.Root.AddNode(groupregulation);
                                        }
                                        // A PLC's subgroup is created on its first block of that
                                        // kind. With one PLC the function group itself takes the
                                        // nodes.
                                        if ((plcfunction1 == null))
                                        {
                                            if (PLCs.Count > 1)
                                            {
                                                plcfunction1 = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                                                plcfunction1.String = plcfunction1.Name;
                                                plcfunction1.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                                                groupregulation.AddNode(plcfunction1);
                                            }
                                            else
                                            {
                                                if (plcfunction1 == null)
                                                {
                                                    plcfunction1 = groupregulation;
                                                }
                                            }
                                        }

                                        plcfunction1.AddNode(bgroup);
                                    }


                                    if (bgroup.Category == BaseNode.Categories.PONOFF_NODE)
                                    {
                                        if (groupponoff == null)
                                        {
                                            groupponoff = new GroupNode(App.Resources.GetString("STRING_DISPLAYPONOFF_GROUP"));
                                            groupponoff.String = groupponoff.Name;
                                            panel.Root.AddNode(groupponoff);
                                        }
                                        if ((plcfunction2 == null))
                                        {
                                            if (PLCs.Count > 1)
                                            {
                                                plcfunction2 = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                                                plcfunction2.String = plcfunction2.Name;
                                                plcfunction2.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                                                groupponoff.AddNode(plcfunction2);
                                            }
                                            else
                                            {
                                                if (plcfunction2 == null)
                                                {
                                                    plcfunction2 = groupponoff;
                                                }
                                            }
                                        }

                                        plcfunction2.AddNode(bgroup);
                                    }
                                    if (bgroup.Category == BaseNode.Categories.TIMER_NODE)
                                    {
                                        if (grouptimer == null)
                                        {
                                            grouptimer = new GroupNode(App.Resources.GetString("STRING_HMITIMER_GROUP"));
                                            grouptimer.String = grouptimer.Name;
                                            panel.Root.AddNode(grouptimer);
                                        }
                                        if ((plcfunction3 == null))
                                        {
                                            if (PLCs.Count > 1)
                                            {
                                                plcfunction3 = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                                                plcfunction3.String = plcfunction3.Name;
                                                plcfunction3.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                                                grouptimer.AddNode(plcfunction3);
                                            }
                                            else
                                            {
                                                if (plcfunction3 == null)
                                                {
                                                    plcfunction3 = grouptimer;
                                                }
                                            }
                                        }
                                        plcfunction3.AddNode(bgroup);
                                    }

                                    // Pump nodes get a group here, unlike in the HMI function
                                    // tree, while PONOFFSA nodes have no group in the panel.
                                    if (bgroup.Category == BaseNode.Categories.PUMPS)
                                    {
                                        if (grouppump == null)
                                        {
                                            grouppump = new GroupNode(App.Resources.GetString("STRING_HMIPUMPS_GROUP"));
                                            grouppump.String = grouppump.Name;
                                            panel.Root.AddNode(grouppump);
                                        }
                                        if ((plcfunction4 == null))
                                        {
                                            if (PLCs.Count > 1)
                                            {
                                                plcfunction4 = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                                                plcfunction4.String = plcfunction4.Name;
                                                plcfunction4.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                                                grouppump.AddNode(plcfunction4);
                                            }
                                            else
                                            {
                                                if (plcfunction4 == null)
                                                {
                                                    plcfunction4 = grouppump;
                                                }
                                            }
                                        }
                                        plcfunction4.AddNode(bgroup);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            //VARIABLES
            //PLC
            GroupNode plcvariable;

            GroupNode currentplcvariables = new GroupNode(App.Resources.GetString("STRING_HMILOCALVARIABLES_GROUP"));
            GroupNode globalvariables = new GroupNode(App.Resources.GetString("STRING_HMIGLOBALVARIABLES_GROUP"));
            GroupNode alarmsgroup = new GroupNode(App.Resources.GetString("STRING_DISPLAYALARMS_GROUP"));
            currentplcvariables.String = currentplcvariables.Name;
            globalvariables.String = globalvariables.Name;
            alarmsgroup.String = alarmsgroup.Name;

            panel.Root.AddNode(currentplcvariables);
            panel.Root.AddNode(globalvariables);
            panel.Root.AddNode(alarmsgroup);

            //LOCALI
            foreach (PLC p in this.PLCs)
            {

                currentplcvariables.DisplayViewType = BaseNode.DisplayViewTypes.ITEMLIST;
                if (PLCs.Count > 1)
                {
                    plcvariable = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    plcvariable.String = plcvariable.Name;
                    currentplcvariables.AddNode(plcvariable);
                }
                else
                {
                    plcvariable = currentplcvariables;
                }

                ArrayList programlist = p.GetAllPrograms();

                p.GenerateVariablesforDisplay(ref plcvariable, ref programlist);
                // A per-PLC local group that the PLC left empty is removed again.
                if (plcvariable != null && plcvariable.Nodes.Count == 0)
                {
                    currentplcvariables.Remove(plcvariable);
                }
            }

            //GLOBALI
            GroupNode plcglobalvariable;

            foreach (PLC p in this.PLCs)
            {
                plcglobalvariable = null;

                if (PLCs.Count > 1)
                {
                    plcglobalvariable = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    plcglobalvariable.String = plcglobalvariable.Name;
                }
                else
                {
                    plcvariable = globalvariables;
                }

                // The global group for this PLC is created by the time its first node appears and
                // is added only if some variable produced a node.
                bool added = false;
                foreach (Variable v in p.Variables)
                {
                    if (v is MemoryVariable && v.MemoryType != Variable.MemoryTypes.ROM && !(v is AlarmVariable))
                    {
                        VariablesNode n = v.GenerateDisplayNode(p);

                        currentplcvariables.String = currentplcvariables.Name;

                        if (n != null)
                        {
                            added = true;
                            if (plcglobalvariable == null) plcglobalvariable = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                            plcglobalvariable.AddNode(n);
                        }

                    }
                }
                if (added == true) globalvariables.AddNode(plcglobalvariable);
            }

            //ALARMS
            GroupNode plcalarm;

            foreach (PLC p in this.PLCs)
            {
                plcalarm = null;

                if (PLCs.Count > 1)
                {
                    plcalarm = new GroupNode(string.Format("PLC_{0:X2}H", p.Code));
                    plcalarm.String = plcalarm.Name;
                    alarmsgroup.AddNode(plcalarm);
                }
                else
                {
                    plcalarm = alarmsgroup;
                }

                p.GenerateAlarmsforDisplay(ref plcalarm);
            }
        }

		/// <summary>
		/// Completes an OPC item from the tele HMIs. For each HMI with UseTele set whose tree has a
		/// node with the item's ID, the driver comes from that node's protocol and the node fills
		/// the item. A later match overwrites an earlier one, and an item with no match is left
		/// untouched.
		/// </summary>
		internal void FillTeleItem(SelriVo.Serialization.OPCItemElement item)
		{
			foreach (HMI hmi in HMIs)
			{
				if (hmi.UseTele == true)
				{
					HMINode node = hmi.GetItemByOPCName(item.ItemID);
					if (node != null)
					{
						// The protocol is converted by number, so the two enums must keep matching
						// values.
						item.Driver = (Drivers)(int)node.Protocol;
						node.FillOPCItemElement(ref item);
					}
				}
			}
		}


		/// <summary>
		/// Rebuilds the OPC item list of the current designer project from what synoptics and
		/// alarms use. Every ItemID in a synoptic's XAML counts one reference. PID, ROnOff,
		/// Scheduler, SAScheduler, Compensator and AlarmLight elements also add the items their
		/// icon class lists, and each alarm tag counts one more. Keys are lower-cased, so IDs
		/// differing only in case share one entry and keep the first spelling seen. The list is
		/// then cleared and refilled.
		/// </summary>
		public void CheckAndSyncroItems()
		{
			Dictionary<string, TempOPCItemObject> items = new Dictionary<string, TempOPCItemObject>();
			foreach (SelriVo.Designer.WPFSynoptic syn in SelriVo.Designer.EditorHelper.CurrentProject.Synoptics)
			{
				//leggo tutto il file del synottico
				System.IO.StreamReader sr = new System.IO.StreamReader(syn.XamlPath);
				string content = sr.ReadToEnd();
				sr.Close();

				// Matches ItemID="..." anywhere in the file, ignoring case. The value cannot
				// contain quotes or line breaks.
				System.Text.RegularExpressions.Regex re = new System.Text.RegularExpressions.Regex("ItemID=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				System.Text.RegularExpressions.Match ma = re.Match(content);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						string itemid = ma.Groups[1].Value;

						if (!items.ContainsKey(itemid.ToLower()))
						{
							TempOPCItemObject var = new TempOPCItemObject();
							var.ItemID = itemid;
							var.reference = 1;
							items.Add(itemid.ToLower(), var);
						}
						else
						{
							items[itemid.ToLower()].reference++;
						}
					}
					ma = ma.NextMatch();

				}
				//PID
				List<string> added = new List<string>();
				//remove newlines
				string noguicontent = content.Replace("\r\n", "");
				// Without RegexOptions.Singleline the dot does not match \n, so removing CRLF
				// pairs lets an element spread over several lines match; a lone LF still ends the
				// match. The lazy quantifiers take the first ItemID after the opening tag and stop
				// at the nearest closing tag, and the attribute searches below run on the whole
				// matched element, children included.
				System.Text.RegularExpressions.Regex reitem = new System.Text.RegularExpressions.Regex("<sei:PID[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:PID>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						//itemid
						System.Text.RegularExpressions.Regex reusesetpoint = new System.Text.RegularExpressions.Regex("UseSetpoint=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						System.Text.RegularExpressions.Match uses = reusesetpoint.Match(ma.Groups[0].Value);
						// UseSetpoint and Extended default to true when absent. Any value other
						// than true, in any letter case, means false.
						bool usesetpoint = true;
						if (uses.Success)
						{
							usesetpoint = uses.Groups[1].Value.ToLower() == "true";
						}

						System.Text.RegularExpressions.Regex reextended = new System.Text.RegularExpressions.Regex("Extended=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						uses = reextended.Match(ma.Groups[0].Value);
						bool extended = true;
						if (uses.Success)
						{
							extended = uses.Groups[1].Value.ToLower() == "true";
						}


						SelriVo.Icons.PID.AddOtherItems(ma.Groups[1].Value, usesetpoint, extended, ref added);
					}

					ma = ma.NextMatch();
				}

				//ROnOff
				noguicontent = content.Replace("\r\n", "");
				reitem = new System.Text.RegularExpressions.Regex("<sei:ROnOff[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:ROnOff>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						//itemid
						System.Text.RegularExpressions.Regex reusesetpoint = new System.Text.RegularExpressions.Regex("UseSetpoint=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						System.Text.RegularExpressions.Match uses = reusesetpoint.Match(ma.Groups[0].Value);
						bool usesetpoint = true;
						if (uses.Success)
						{
							usesetpoint = uses.Groups[1].Value.ToLower() == "true";
						}

						System.Text.RegularExpressions.Regex resteps = new System.Text.RegularExpressions.Regex("Steps=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						System.Text.RegularExpressions.Match steps = resteps.Match(ma.Groups[0].Value);

						// Steps defaults to 1. A non-numeric value makes int.Parse throw, which
						// ends the whole sync.
						if (steps.Success)
						{
							SelriVo.Icons.ROnOff.AddOtherItems(ma.Groups[1].Value, usesetpoint, int.Parse(steps.Groups[1].Value), ref added);
						}
						else
						{
							SelriVo.Icons.ROnOff.AddOtherItems(ma.Groups[1].Value, usesetpoint, 1, ref added);
						}
						
					}

					ma = ma.NextMatch();
				}

				//Scheduler
				noguicontent = content.Replace("\r\n", "");
				reitem = new System.Text.RegularExpressions.Regex("<sei:Scheduler[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:Scheduler>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						//itemid
						System.Text.RegularExpressions.Regex reusesetpoint = new System.Text.RegularExpressions.Regex("IsDaily=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						System.Text.RegularExpressions.Match uses = reusesetpoint.Match(ma.Groups[0].Value);

						// bool.Parse accepts true or false in any letter case and throws on
						// anything else. A missing IsDaily means false.
						if (uses.Success)
						{
							SelriVo.Icons.Scheduler.AddOtherItems(ma.Groups[1].Value, bool.Parse(uses.Groups[1].Value), ref added);
						}
						else
						{
							SelriVo.Icons.Scheduler.AddOtherItems(ma.Groups[1].Value, false, ref added);
						}
						
					}

					ma = ma.NextMatch();
				}

				//SA Scheduler
				reitem = new System.Text.RegularExpressions.Regex("<sei:SAScheduler[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:SAScheduler>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				// Reuses noguicontent as it was built for the Scheduler step.
				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						//itemid
						string itemid = ma.Groups[1].Value;
						//daily
						System.Text.RegularExpressions.Regex reusesetpoint = new System.Text.RegularExpressions.Regex("IsDaily=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						System.Text.RegularExpressions.Match uses = reusesetpoint.Match(ma.Groups[0].Value);

						bool daily = false;
						if (uses.Success)
						{
							daily = bool.Parse(uses.Groups[1].Value);
						}
						//multioutput
						System.Text.RegularExpressions.Regex remultioutput = new System.Text.RegularExpressions.Regex("IsMultioutput=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						uses = remultioutput.Match(ma.Groups[0].Value);

						bool multioutput = false;
						if (uses.Success)
						{
							multioutput = bool.Parse(uses.Groups[1].Value);
						}
						//passi
						System.Text.RegularExpressions.Regex repassi = new System.Text.RegularExpressions.Regex("Bands=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						uses = repassi.Match(ma.Groups[0].Value);
						// Missing Bands, Holidays and Festivities count as 0, and missing flags as
						// false.
						int passi = 0;
						if (uses.Success)
						{
							passi = int.Parse(uses.Groups[1].Value);
						}

						System.Text.RegularExpressions.Regex reholiday = new System.Text.RegularExpressions.Regex("Holidays=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						uses = reholiday.Match(ma.Groups[0].Value);
						int holidays = 0;
						if (uses.Success)
						{
							holidays = int.Parse(uses.Groups[1].Value);
						}

						System.Text.RegularExpressions.Regex refest = new System.Text.RegularExpressions.Regex("Festivities=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
						uses = refest.Match(ma.Groups[0].Value);
						int festivities = 0;
						if (uses.Success)
						{
							festivities = int.Parse(uses.Groups[1].Value);
						}

						SelriVo.Icons.SAScheduler.AddOtherItems(itemid, daily, passi, holidays, festivities, multioutput, ref added);
					}

					ma = ma.NextMatch();
				}

				//Compensatore
				noguicontent = content.Replace("\r\n", "");
				reitem = new System.Text.RegularExpressions.Regex("<sei:Compensator[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:Compensator>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					System.Text.RegularExpressions.Regex reusesetpoint = new System.Text.RegularExpressions.Regex("Extended=\"([^\"\n\r]*)\"", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
					System.Text.RegularExpressions.Match uses = reusesetpoint.Match(ma.Groups[0].Value);
					bool extended = true;
					if (uses.Success)
					{
						extended = uses.Groups[1].Value.ToLower() == "true";
					}

					if (ma.Groups.Count >= 2)
					{
						SelriVo.Icons.Compensator.AddOtherItems(ma.Groups[1].Value, extended, ref added);
					}

					ma = ma.NextMatch();
				}

				//AlarmLight
				noguicontent = content.Replace("\r\n", "");
				reitem = new System.Text.RegularExpressions.Regex("<sei:AlarmLight[^>]*>.*?ItemID=\"([^\"\n\r]*)\".*?</sei:AlarmLight>", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

				ma = reitem.Match(noguicontent);

				while (ma.Success)
				{
					if (ma.Groups.Count >= 2)
					{
						SelriVo.Icons.AlarmLight.AddOtherItems(ma.Groups[1].Value, ref added);
					}
					ma = ma.NextMatch();
				}

				// Items added by the icon classes are counted like direct references. added is
				// rebuilt for each synoptic, so each synoptic adds its own counts.
				foreach (string itemid in added)
				{
					if (!items.ContainsKey(itemid.ToLower()))
					{
						TempOPCItemObject var = new TempOPCItemObject();
						var.ItemID = itemid;
						var.reference = 1;
						items.Add(itemid.ToLower(), var);
					}
					else
					{
						items[itemid.ToLower()].reference++;
					}
				}
			}

			// Each alarm tag counts one reference, so an item used only by an alarm still appears
			// in the list.
			foreach (Alarm a in SelriVo.Designer.EditorHelper.CurrentProject.AlarmConfiguration.Alarms)
			{
				string itemid = a.Tag;


				if (!items.ContainsKey(itemid.ToLower()))
				{
					TempOPCItemObject var = new TempOPCItemObject();
					var.ItemID = itemid;
					var.reference = 1;
					items.Add(itemid.ToLower(), var);
				}
				else
				{
					items[itemid.ToLower()].reference++;
				}

			}

			SelriVo.Designer.EditorHelper.CurrentProject.OPCConfiguration.Items.Clear();
			foreach (TempOPCItemObject v in items.Values)
			{
				OPCItemElement item = new OPCItemElement();

				item.ItemID = v.ItemID;
				item.Reference = v.reference;

				FillTeleItem(item);
				// An item whose driver ends up as ADDRESSDECODER, whether set from a node protocol
				// or left unchanged, is switched to PLC_MODBUS.
				if (item.Driver == Drivers.ADDRESSDECODER)
				{
					item.Driver = Drivers.PLC_MODBUS;
				}

				SelriVo.Designer.EditorHelper.CurrentProject.OPCConfiguration.Items.Add(item);
			}
		}

		/// <summary>
		/// Working record for one item while counting: the ID as first seen and its number of
		/// references.
		/// </summary>
		private class TempOPCItemObject
		{
			public string ItemID;
			public int reference;
		}

		/// <summary>
		/// Searches only the first HMI with UseTele set and answers from it alone. The result is
		/// false when there is no such HMI or the ID is absent from it.
		/// </summary>
		internal bool HasTeleItem(OPCItemElement item)
		{
			foreach (HMI hmi in HMIs)
			{
				if (hmi.UseTele == true)
				{
					HMINode node = hmi.GetItemByOPCName(item.ItemID);
					if (node != null) return true;
					return false;
				}
			}
			return false;
		}

		/// <summary>
		/// Keeps the supervision alarm list and OPC items in step with one alarm variable of a PLC,
		/// using the first tele HMI. The item ID has the form &lt;HMI
		/// name&gt;:PLC_&lt;code&gt;H.Events[&lt;name&gt;], with dots in the name turned into
		/// underscores. For example, HMI T1, code 5 and alarm A.B give T1:PLC_05H.Events[A_B].
		/// Nothing happens without WPFProject or a tele HMI.
		/// </summary>
		internal void SyncronizeTeleAlarm(PLC plc, AlarmVariable alarmvar)
		{
			if (WPFProject == null) return;

			HMI hmiTele = null;
			foreach (HMI hmi in HMIs)
			{
				if (hmi.UseTele == true)
				{
					hmiTele = hmi;
					break;
				}
			}

			if (hmiTele != null)
			{
				bool added = false;
				// The node is generated with sampling value 1000 and OPC database export, only to
				// fill the item's other fields before its ID is replaced below.
				HMIDigitalNode hdn = alarmvar.GenerateHMINode(plc, 1000, HMI.ExportTypes.OPC_DATABASE, false) as HMIDigitalNode;
				OPCItemElement item = new OPCItemElement();
				hdn.FillOPCItemElement(ref item);
				string itemid = hmiTele.Name + ":PLC_" + string.Format("{0:X2}H", plc.Code) + ".Events[" + alarmvar.Name.Replace(".", "_") + "]";
				item.ItemID = itemid;

				foreach (Alarm ala in WPFProject.AlarmConfiguration.Alarms)
				{
					// An existing alarm with exactly this tag, case included, is updated in place.
					// Otherwise a new reserved alarm is added.
					if (ala.Tag == itemid)
					{
						ala.Description = alarmvar.Remark;
						ala.Subject = alarmvar.Name;
						ala.Area = plc.Area;
						ala.ReservedAlarm = true;
						added = true;
						break;

					}
				}

				if (!added)
				{
					Scada.Server.Alarms.Alarm alarm = new Alarm();
					alarm.Tag = itemid;
					alarm.ReservedAlarm = true;
					alarm.Area = plc.Area;
					if (itemid.Contains("Events[EV_7_7]"))
					{
						alarm.ReadSecurityCategory = alarm.NotifySecurityCategory = Scada.Server.Security.User.SecurityCategories.Administrator | Scada.Server.Security.User.SecurityCategories.Assistance;
					}
					alarm.Description = alarmvar.Remark;
					WPFProject.AlarmConfiguration.Alarms.Add(alarm);
				}

				// ReplaceOPCItem runs whether the alarm was found or newly added.
				WPFProject.ReplaceOPCItem(item, false);
			}
		}

		/// <summary>
		/// Returns the first PLC with this code, or null.
		/// </summary>
		internal PLC GetPLCByCode(byte code)
		{
			foreach (PLC plc in this.PLCs)
			{
				if (plc.Code == code) return plc;
			}
			return null;
		}

		/// <summary>
		/// Returns the lowest code from 1 to 253 that no PLC uses. When 1 to 253 are all taken it
		/// answers 254, whether or not 254 is itself in use.
		/// </summary>
		internal byte GetNextAvailableDDCCode()
		{
			bool isUsed = false;

			for (byte b = 1; b < 254; b++)
			{
				isUsed = false;
				foreach (PLC plc in this.PLCs)
				{
					if (plc.Code == b)
					{
						isUsed = true;
						break;
					}
				}
				if (!isUsed)
				{
					return b;
				}
			}

			return 254;
		}

		/// <summary>
		/// Walks the PLCs in list order and answers for the first one carrying the code.
		/// </summary>
		internal SelriVo.IO.Drivers.Protocols.Protocols GetPlcProtocol(byte code)
		{
			SelriVo.IO.Drivers.Protocols.Protocols proto =  SelriVo.IO.Drivers.Protocols.Protocols.ADDRESSDECODER;
			foreach (PLC plc in this.PLCs)
			{
				// Controllers of this type follow the application connection type: 0 (serial)
				// means serial, anything else means IP. Any other PLC with the code gets the address
				// decoder, which is also the answer when the code is unknown.
				if (plc.Code == code && (plc as DDCWce) != null)
				{
					if(App.ConnectionType != Channel.ConnectionTypes.SerialConnection)
					{
						return SelriVo.IO.Drivers.Protocols.Protocols.MULTIPROTOCOL_SELRIVOOVERIP;
					}
					else
					{
						return SelriVo.IO.Drivers.Protocols.Protocols.MULTIPROTOCOL_SELRIVOOVERSERIAL;
					}
				}

				if (plc.Code == code && plc != null)
				{
					return SelriVo.IO.Drivers.Protocols.Protocols.ADDRESSDECODER;
				}
			}

			return proto;
		}

		/// <summary>
		/// The first PLC in the list that is a StandAlonePLC or a DDCCompact decides the string,
		/// and code only fills the second field. For example, code 3 with a StandAlonePLC first
		/// gives EZ80_MODBUS,3,59,59,10. A list with neither kind gives an empty string.
		/// </summary>
		internal string GetPlcProtocolParameters(byte code)
		{
			foreach (PLC plc in this.PLCs)
			{
				if (plc as StandAlonePLC != null)
				{
					return "EZ80_MODBUS,"+code.ToString()+",59,59,10";
				}

				if (plc as DDCCompact != null)
				{
					return "EZ80_MODBUS,"+code.ToString()+",32,32,10";
				}
			}

			return "";
		}

		/// <summary>
		/// Static, so one Parameters object is shared by every Project instance.
		/// </summary>
		public static Parameters Parameters = new Parameters();
		#endregion
		#endregion
	}
}
