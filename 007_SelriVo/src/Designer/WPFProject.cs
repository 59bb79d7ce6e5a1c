/*
 * Manages an editor-side WPF SCADA project on disk. It loads an MSBuild project and the XML
 * configuration files around it into public fields, and Save writes them all back. Synoptic pages
 * are the .xaml items of the MSBuild project. Synoptics finds them lazily, and their Order and
 * Group attributes are read from and written into the raw XAML text or into cached XamlFile
 * objects. Save also lines up image Resource items and the Images folder with what the pages
 * reference, copies runtime binaries, and mirrors editor channel settings into the runtime channel
 * file. Build calls Save and then compiles, and Run starts the result. Load or CreateProject must
 * come first, since the project folder they set is the base of nearly every path.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Windows;
using Microsoft.Build.BuildEngine;
using SelriVo.IO.Drivers;
using SelriVo.Serialization;
using SelriVo.Designer.XamlParser;
using SelriVo.Designer.VS;
using SelriVo.DataLogger;
using SelriVo.Historian;
using Scada.Server.Configurations;
using Scada.Server.Security;
using Scada.Server.Alarms;
using Scada.Server.NameSpace;
using StartUpConfiguration = SelriVo.Serialization.StartUpConfiguration;
using PlantConfiguration = Scada.Server.Configurations.PlantConfiguration;
using Alarm = Scada.Server.Alarms.Alarm;

namespace SelriVo.Designer
{
    /// <summary>
    /// Many steps here swallow exceptions in empty catch blocks, so a failed file operation usually
    /// leaves no trace beyond a false or null return where the method has one.
    /// </summary>
    public class WPFProject
    {
        #region Members
        public bool Changed;
        /// <summary>
        /// The MSBuild project read from the .csproj; synoptic discovery, image Resource items and
        /// builds all go through it. Load sets it to null when loading fails, which makes
        /// GetSynoptics return an empty list and Save and Build return false.
        /// </summary>
        private Microsoft.Build.BuildEngine.Project m_vsproject;
        /// <summary>
        /// Engine that owns m_vsproject. Load replaces both together, CreateProject builds its
        /// project on this same engine, and Build registers its file logger here.
        /// </summary>
        private Microsoft.Build.BuildEngine.Engine m_engine;
        /// <summary>
        /// Lazy cache behind Synoptics: it stays null until first read and is then kept, with
        /// CreateSynoptic and RemoveSynoptic adding and removing entries in place.
        /// </summary>
        private List<WPFSynoptic> m_synoptics;
        /// <summary>
        /// Process handle kept by Run.
        /// </summary>
        private System.Diagnostics.Process m_process;
        /// <summary>
        /// Folder that holds the project file, set by Load or CreateProject. Every configuration,
        /// image and output path is built from it, and ProjectPath reads it without a null check.
        /// </summary>
        private DirectoryInfo m_projectpath;
        public TrendsNamespace DataLogger;
        public HistorianConfiguration Historians;
        /// <summary>
        /// Parsed XamlFile objects for synoptics opened in the designer. SaveSynoptic and
        /// ReplaceAreas edit through an entry whose path matches the synoptic's, ignoring case, and
        /// otherwise edit the raw file; RemoveSynoptic removes the entry whose key equals XamlPath.
        /// </summary>
        public Dictionary<string, XamlFile> XamlSynoticsFiles;
        /// <summary>
        /// Tag list read from Exe\opc.xml; each entry carries a Reference count kept by AddOPCItem,
        /// RemoveOPCItem and ReplaceOPCItem.
        /// </summary>
        public OPCConfiguration OPCConfiguration;
        public StartUpConfiguration StartUpConfiguration;
        public PlantConfiguration PlantConfiguration;
        /// <summary>
        /// Editor channel list, stored as ConfigChannels.xml in the project folder.
        /// </summary>
        public ChannelsConfiguration ChannelsConfiguration;
        /// <summary>
        /// Channel list used by the runtime, stored as exe\Channels.xml; Save fills or updates it
        /// from ChannelsConfiguration.
        /// </summary>
        public ChannelsConfiguration RuntimeChannelsConfiguration;
        public AccessPolicy UserConfiguration;
        public AlarmDispatcher AlarmConfiguration;
        /// <summary>
        /// Rebuilt on each Save: maps the lower-case, forward-slash path of each image any synoptic
        /// references to its original-case relative path with backslashes, the form used in
        /// Resource items.
        /// </summary>
        internal Dictionary<string, string> m_images;
        /// <summary>
        /// Dashboards edited in the designer; Load fills the list and Save writes one file per
        /// entry.
        /// </summary>
        public List<SelriVo.Serialization.Dashboard> Dashboards;
        #endregion

        #region Constructor\Destructor

        /// <summary>
        /// Prepares an empty project with fresh configurations and a default user. The MSBuild
        /// project made here has no file behind it, and CreateProject replaces it once it has
        /// written and loaded the .csproj.
        /// </summary>
        public WPFProject()
        {
            this.m_vsproject = new Microsoft.Build.BuildEngine.Project();
            this.m_engine = new Microsoft.Build.BuildEngine.Engine();
            XamlSynoticsFiles = new Dictionary<string, XamlFile>();
            OPCConfiguration = new OPCConfiguration();
            ChannelsConfiguration = new ChannelsConfiguration();
            RuntimeChannelsConfiguration = new ChannelsConfiguration();
            PlantConfiguration = new PlantConfiguration();
            UserConfiguration = new AccessPolicy();
            AlarmConfiguration = new AlarmDispatcher();
            StartUpConfiguration = new StartUpConfiguration();
            UserConfiguration.CreateDefaultUser();
            this.Dashboards = new List<SelriVo.Serialization.Dashboard>(); 
        }
        /// <summary>
        /// Creates only the OPC, channel, access-policy and alarm configurations; the remaining
        /// fields stay null here.
        /// </summary>
        public WPFProject(string path)
        {
            OPCConfiguration = new OPCConfiguration();
            ChannelsConfiguration = new ChannelsConfiguration();
            UserConfiguration = new AccessPolicy();
            AlarmConfiguration = new AlarmDispatcher();
        }
        #endregion
        #region Properties & methods


        /// <summary>
        /// Appends the item and counts one more use of it. No ItemID check is made, so adding an
        /// item whose ID is already listed gives a second entry; ReplaceOPCItem is the call that
        /// reuses an existing entry. Nothing happens when OPCConfiguration is null.
        /// </summary>
        public void AddOPCItem(OPCItemElement item)
        {
            if(OPCConfiguration != null)
            {
                OPCConfiguration.Items.Add(item);
                item.Reference++;
            }
        }
        /// <summary>
        /// Drops one use of the first item whose ItemID matches exactly, and removes the item only
        /// when its count falls to zero or below. With Reference 2 it becomes 1 and stays; with
        /// Reference 1 it becomes 0 and is removed. An unknown ID changes nothing.
        /// </summary>
        public void RemoveOPCItem(string itemID)
        {
            if (OPCConfiguration != null)
            {
                OPCItemElement el = null;
                foreach (OPCItemElement item in OPCConfiguration.Items)
                {
                    if (item.ItemID == itemID)
                    {
                        el = item;
                        break;
                    }
                }
                if (el != null)
                {
                    el.Reference--;
                    if(el.Reference <= 0)
                        OPCConfiguration.Items.Remove(el);
                }
            }
        }
        /// <summary>
        /// Swaps the listed item that has the same ItemID for the given object and carries the old
        /// use count over. An old Reference of 3 becomes 4 on the new item with addreference, or
        /// stays 3 without it. The new object goes to the end of the list. With no match it falls
        /// back to AddOPCItem, which increments the item's own Reference instead.
        /// </summary>
        public void ReplaceOPCItem(OPCItemElement item, bool addreference)
        {
            if (OPCConfiguration != null)
            {
                OPCItemElement el = null;
                foreach (OPCItemElement i in OPCConfiguration.Items)
                {
                    if (i.ItemID == item.ItemID)
                    {
                        el = i;
                        break;
                    }
                }
                if (el != null)
                {
                    int oldref = el.Reference;

                    OPCConfiguration.Items.Remove(el);
                    OPCConfiguration.Items.Add(item);
                    if(addreference)
                        item.Reference = oldref + 1;
                    else
                        item.Reference = oldref;
                }
                else
                    AddOPCItem(item);
            }
        }

        /// <summary>
        /// Carica un progetto esistente
        /// </summary>
        /// <param name="path">percorso e nome del file di progetto</param>
        /// <returns>true se viene caricato correttamente, false se si verificano errori</returns>
        public bool Load(string path)
        {
            // A fresh engine and project on each call, so nothing from a project opened earlier
            // stays in m_vsproject.
            this.m_engine = new Engine();
            // Gives this editor session a random instance number from 0 to 65535554.
            EditorHelper.AppInstance = new Random(Guid.NewGuid().GetHashCode()).Next(0, 65535555);
            this.m_vsproject = new Microsoft.Build.BuildEngine.Project(this.m_engine);
            try
            {
                // A failure here lands in the outer catch, which clears m_vsproject and returns
                // false. Each configuration file below has its own catch that falls back to an
                // empty default, so a project with missing or broken XML files still loads and
                // returns true.
                this.m_vsproject.Load(path);

                //alcune proprietà non sono gestite dalla GUI e andrebbero perse
                m_projectpath = new DirectoryInfo(Path.GetDirectoryName(path));

                try
                {
                    ChannelsConfiguration = ChannelsConfiguration.Load(m_projectpath.FullName + "\\ConfigChannels.xml");
                }
                catch { ChannelsConfiguration = new ChannelsConfiguration(); }

                try
                {
                    // The runtime channel list comes from exe\Channels.xml, separate from the
                    // editor's ConfigChannels.xml; Save keeps the two in step.
                    RuntimeChannelsConfiguration = ChannelsConfiguration.Load(m_projectpath.FullName + "\\exe\\Channels.xml");
                }
                catch { RuntimeChannelsConfiguration = new ChannelsConfiguration(); }

                try
                {
                    OPCConfiguration = OPCConfiguration.Load(m_projectpath.FullName + "\\Exe\\opc.xml");
                    foreach (OPCItemElement i in OPCConfiguration.Items)
                        if (i.Driver == Drivers.DRIVER_EZ80)
                            i.Driver = Drivers.DRIVER_EZ80PLUS;     //se ci sono variabili del vecchio driver convertile sul primo driver nuovo
                }
                catch { OPCConfiguration = new OPCConfiguration(); }
                try
                {
                    this.UserConfiguration = AccessPolicy.Load(m_projectpath.FullName + "\\Exe\\users.xml");
                }
                catch { UserConfiguration = new AccessPolicy(); }
                try
                {
                    this.AlarmConfiguration = AlarmDispatcher.Load(m_projectpath.FullName + "\\AlarmsConfiguration.xml");
                }
                catch { AlarmConfiguration = new AlarmDispatcher(); }
                try
                {
                    this.StartUpConfiguration = StartUpConfiguration.Load(m_projectpath.FullName + "\\Exe\\startup.xml");
                }
                catch { StartUpConfiguration = new StartUpConfiguration(); }
                try
                {
                    this.PlantConfiguration = PlantConfiguration.Load(m_projectpath.FullName + "\\Exe\\configuration.xml");
                }
                catch { PlantConfiguration = new PlantConfiguration(); }
                try
                {
                    // Only files whose extension is exactly .xml, in that case, are read. A
                    // dashboard that fails to load is skipped on its own. FileName is set from the
                    // file name without extension so that Save writes the dashboard back to the
                    // same file.
                    DirectoryInfo di = new DirectoryInfo(m_projectpath.FullName + "\\Dashboards");
                    if (di.Exists)
                    {
                        foreach (FileInfo fi in di.GetFiles())
                        {
                            if (fi.Extension == ".xml")
                            {
                                try
                                {
                                    SelriVo.Serialization.Dashboard d = SelriVo.Serialization.Dashboard.Load(fi.FullName);
                                    d.FileName = Path.GetFileNameWithoutExtension(fi.Name);
                                    Dashboards.Add(d);
                                }
                                catch { }
                            }
                        }
                    }
                }
                catch { }


                //carica le proprietà dei sinottici che non sono gestite nella GUI
                //e che sono salvate come attributi personalizzati nei file xaml
                this.CompleteDeserialize();
                                
                return true;
            }
            catch
            { 
                // With m_vsproject null, later calls to Save and Build return false and
                // GetSynoptics returns an empty list.
                m_vsproject = null;
                return false;
            }
        }
        
        /// <summary>
        /// Completa il caricamento delle proprietà dei sinottici che non sono 
        /// pienamente utilizzabili nella GUI
        /// </summary>
        private void CompleteDeserialize()
        {
            
            // One try covers the whole loop, so an unreadable XAML file stops the scan and the
            // remaining synoptics keep the Order and Area they had.
            try
            {
                //cerca le informazioni personalizzate nel file xaml
                foreach (WPFSynoptic synoptic in this.Synoptics)
                {
                    StreamReader rd = new StreamReader(synoptic.XamlPath);
                    string s = rd.ReadToEnd();
                    rd.Close();
                    //cerca il parametro di ordine
                    Regex order = new Regex("Order=\"(?<value>[a-zA-Z0-9 _]+)\"", RegexOptions.IgnoreCase);
                    // Only the first Order="..." in the text counts, matched without regard to
                    // case. The value may hold letters, digits, spaces and underscores, so
                    // Order="4" sets Order to 4, while Order="top" fails int.Parse and leaves
                    // Order unchanged.
                    Match m = order.Match(s);
                    if (m.Success)
                    {
                        try
                        {
                            synoptic.Order = int.Parse(m.Groups["value"].Value);
                        }
                        catch { }
                    }
                    //cerca il parametro di area
                    Regex area = new Regex("Group=\"(?<value>[a-zA-Z0-9 _]+)\"", RegexOptions.IgnoreCase);
                    // As with Order, the first Group attribute wins, and its text becomes the Area
                    // without conversion.
                    m = area.Match(s);
                    if (m.Success)
                    {
                        try
                        {
                            synoptic.Area = m.Groups["value"].Value;
                        }
                        catch { }
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Percorso da cui è stato caricato il progetto
        /// </summary>
        public string ProjectPath
        {
            // Throws NullReferenceException until Load or CreateProject has set the folder.
            get { return m_projectpath.FullName; }
        }

        /// <summary>
        /// sinottici disponibili. Quando viene usata la proprietà per la prima volta 
        /// si scandiscono i sinottici del progetto, cosi da non appesantire
        /// il caricamento del progetto all avvio
        /// </summary>
        public List<WPFSynoptic> Synoptics
        {
            get
            {
                // The scan runs once, and an empty result from a missing project is cached too;
                // after that the list changes only through CreateSynoptic and RemoveSynoptic.
                if (this.m_synoptics == null)
                {
                    this.m_synoptics = this.GetSynoptics();
                }
                return this.m_synoptics;
            }
        }
        /// <summary>
        /// recupera l elenco dei sinottici disponibili nel progetto WPF
        /// </summary>
        /// <returns></returns>
        private List<WPFSynoptic> GetSynoptics()
        {
            List<WPFSynoptic> result = new List<WPFSynoptic>();

            if (this.m_vsproject == null) return result;

            // Every evaluated item whose lower-cased Include contains .xaml counts as a synoptic,
            // except code-behind (.xaml.cs) and items equal to app.xaml or system.xaml. Those two
            // tests compare the whole Include, so they apply to files at the project root.
            foreach (BuildItem item in this.m_vsproject.EvaluatedItems)
            {
                String path = item.Include.ToLower();
                if (path.Contains(".xaml")
                                            && !path.Contains(".xaml.cs") 
                                            && path != "app.xaml" 
                                            && path != "system.xaml")
                {
                    string remark = "";
                    StreamReader r = null;
                    try
                    {
                        r = new StreamReader(this.m_projectpath + "\\" + path);
                        String xaml = r.ReadToEnd();
                        // The first Description="..." attribute becomes the remark. A file that
                        // can't be read leaves the remark empty, and the synoptic is still listed.
                        Regex rx = new Regex("Description=\"(.*?)\"");

                        if (rx.IsMatch(xaml))
                        {
                            remark = rx.Matches(xaml)[0].Groups[1].Value;
                        }
                    }
                    catch { }
                    finally
                    {
                        if (r != null)
                            r.Close();
                    }

                    // The name is the part before .xaml with any folder stripped. It is lower case
                    // because Include was lowered, so Views\Main.xaml gives main.
                    string name = Path.GetFileName(path.Substring(0, path.IndexOf(".xaml")));
                    result.Add(new WPFSynoptic(name, remark, this.m_projectpath.FullName));
                }
            }

            return result;
        }

        /// <summary>
        /// Salva tutte le informazioni pertinenti all ambiente di sviluppo
        /// </summary>
        /// <returns></returns>
        public bool Save()
        {            
            // Returns false without touching disk when no MSBuild project is loaded.
            if (this.m_vsproject != null)
            {
                bool result = false;
                
                //copia i file necessari per l esecuzione e il debug
                try
                {
                    // Everything from here to the Exe\Xaml copy shares one try. An exception at
                    // any step skips the steps after it, including the .csproj save and the DLL
                    // copies. The configuration saves further down still run, and result does not
                    // reflect the skipped steps.
                    String execpath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);                                        
                    //salva i file di design in XAML

                    try
                    {
                        // Edits held in cached XamlFile objects are written first, so the image
                        // scan below reads the current XAML text.
                        foreach (XamlFile xf in XamlSynoticsFiles.Values)
                            xf.Save();
                    }
                    catch { }
                    // Runs before the image scan. If it throws, the rest of this try block is
                    // skipped.
                    CheckAndSyncroItems();

                    //aggiunge nuove immagini nel progetto
                    m_images = new Dictionary<string, string>();
                    // Images are gathered across all synoptics, so a picture used on several pages
                    // yields one entry; the lower-case key makes that merge ignore case.
                    foreach (WPFSynoptic syn in this.Synoptics)
                    {
                        //le risorse immagine nei sinottici sono referenziate come:
                        //  /SelriVo;component/Images/test5.png
                        //teniamo da parte invece il percorso relativo:
                        //  Images\test5.png
                        StreamReader rd = new StreamReader(syn.XamlPath);
                        string s = rd.ReadToEnd();
                        rd.Close();
                        //cerca le immagini referenziate
                        Regex order = new Regex(@"/SelriVo;component/(Images/[^/""&]+(.png|.jpg|.bmp|.gif))", RegexOptions.IgnoreCase);
                        // Each match adds one image. For example,
                        // "/SelriVo;component/Images/Pump.png" is stored under the key
                        // "images/pump.png" with the value "Images\Pump.png".
                        for(Match m =order.Match(s);m.Success;m = m.NextMatch())
                        {
                            if (m.Groups.Count >= 2)
                            {
                                string res = m.Groups[1].Value;
                                if(!m_images.ContainsKey(res.ToLower()))
                                    m_images.Add(res.ToLower(), res.Replace('/', '\\'));
                            }
                        }
                    }
                    BuildItemGroup group = null;

                    // A Resource item is added for each referenced image unless some item group
                    // already holds exactly one Resource item with that path, ignoring case.
                    // Groups with several items are not searched, and each added image gets a new
                    // group of its own.
                    foreach (string imgrelpath in m_images.Values)
                    {
                        group = null;
                        string im = imgrelpath.ToLower();
                        foreach (BuildItemGroup g in this.m_vsproject.ItemGroups)
                        {
                            if (g.Count == 1 && g[0].Name == "Resource" && g[0].Include.ToLower() == im)
                            {
                                group = g;
                                break;
                            }
                        }
                        if (group == null)
                            this.m_vsproject.AddNewItemGroup().AddNewItem("Resource", imgrelpath);                            
                    }
                    
                    //elenca i resource non più usati
                    
                    group = null;
                    // The reverse pass collects single-item Resource groups under Images\ that no
                    // synoptic references any more, then removes them after the enumeration has
                    // finished.
                    List<BuildItemGroup> obsoleteresource = new List<BuildItemGroup>();
                    foreach (BuildItemGroup g in this.m_vsproject.ItemGroups)
                    {
                        // The Images\ test is case-sensitive, while the comparison with m_images
                        // ignores case.
                        if (g.Count == 1 && g[0].Name == "Resource" && g[0].Include.Contains("Images\\"))
                        {
                            bool found = false;
                            foreach (string imgrelpath in m_images.Values)
                            {
                                if (g[0].Include.ToLower() == imgrelpath.ToLower())
                                {
                                    found = true;
                                    break;
                                }
                            }
                            if (!found)
                                obsoleteresource.Add(g);
                        }
                    }
                    foreach (BuildItemGroup g in obsoleteresource)
                    {
                        this.m_vsproject.RemoveItemGroup(g);
                    }

                    // Image files directly in the Images folder are deleted when no synoptic
                    // references their file name, ignoring case. Only .png, .jpg, .bmp and .gif
                    // are considered. An image copied in by AddImageResource but not yet placed on
                    // any synoptic is removed here.
                    String imagepath = m_projectpath.FullName + @"\Images\";
                    try
                    {
                        DirectoryInfo td = new DirectoryInfo(imagepath);
                        foreach (FileInfo fi in td.GetFiles())
                        {
                            if (fi.Extension.ToLower() == ".png" || fi.Extension.ToLower() == ".jpg"
                                || fi.Extension.ToLower() == ".bmp" || fi.Extension.ToLower() == ".gif")
                            {
                                bool found = false;
                                foreach (string pt in m_images.Values)
                                {
                                    if (Path.GetFileName(pt).ToLower() == fi.Name.ToLower())
                                    {
                                        found = true;
                                        break;
                                    }
                                }
                                if (!found)
                                {
                                    //elimina il file        
                                    try
                                    {
                                        fi.Delete();
                                    }
                                    catch { }
                                }
                            }
                        }
                    }
                    catch { }
                    //copia le dll
                    DirectoryInfo ddll = new DirectoryInfo(Path.Combine(this.ProjectPath, "dll"));
                    DirectoryInfo slddll = new DirectoryInfo(Path.Combine(this.ProjectPath, @"Silverlight\dll"));
                    // The project is always written as Scada45.csproj in the project folder.
                    this.m_vsproject.Save(this.m_projectpath.FullName + "\\Scada45.csproj");
                    // Runtime binaries are copied with overwrite from the editor's own folder into
                    // dll, and into Silverlight\dll only when that folder exists. A missing source
                    // file throws and also skips the Exe\Xaml copy.
                    File.Copy(execpath + "\\SelriVo.Icons.dll", ddll.FullName + "\\SelriVo.Icons.dll", true);
                    File.Copy(execpath + "\\SelriVo.Runtime.dll", ddll.FullName + "\\SelriVo.Runtime.dll", true);
                    File.Copy(execpath + "\\SelriVo Server.exe", ddll.FullName + "\\SelriVo Server.exe", true);
                    File.Copy(execpath + "\\LorleLor.dll", ddll.FullName + "\\LorleLor.dll", true);
                    File.Copy(execpath + "\\WPFToolkit.dll", ddll.FullName + "\\WPFToolkit.dll", true);
                    if(slddll.Exists)
                    {
                        File.Copy(execpath + "\\SLdll\\SelriVo.Icons.dll", slddll.FullName + "\\SelriVo.Icons.dll", true);
                        File.Copy(execpath + "\\SLdll\\SelriVo.Runtime.dll", slddll.FullName + "\\SelriVo.Runtime.dll", true);
                    }

                    //copia (xaml only) per esecuzione in exe
                    String pathonly = this.m_projectpath.FullName + "\\Exe\\Xaml\\";
                    // Every top-level .xaml file except App.xaml is copied into Exe\Xaml, which is
                    // created when missing, overwriting older copies; code-behind files are not
                    // copied.
                    try
                    {
                        DirectoryInfo td = new DirectoryInfo(pathonly);
                        DirectoryInfo tdsrc = new DirectoryInfo(this.m_projectpath.FullName);
                        if (!td.Exists)
                            td.Create();                        
                        foreach(FileInfo fi in tdsrc.GetFiles("*.xaml"))
                            if(fi.Name.ToLower() !="app.xaml")
                                fi.CopyTo(td + @"\" + fi.Name, true);
                    }
                    catch { }
                    
                }
                catch { }

                //salva la configurazione
                result = this.OPCConfiguration.Save(this.m_projectpath.FullName);
                // result starts from the OPC save, and each later failure can only clear it. The
                // method returns true only when the OPC and startup saves report success and none
                // of the saves in between throws.
                try
                {
                    ChannelsConfiguration.Save(m_projectpath.FullName + "\\ConfigChannels.xml", this.ChannelsConfiguration);
                }
                catch { result = false; }

                //allinea il canale usato dal runtime con la configurazione dell editor
                try
                {
                    // With no runtime channel yet, the first enabled editor channel is added to
                    // the runtime list under the name CH0_Scada; the rename happens after
                    // ConfigChannels.xml was written. When the editor has no enabled channel,
                    // exe\Channels.xml is not written.
                    if (RuntimeChannelsConfiguration.Channels.Count == 0)
                    {
                        //se non ci sono canali per il runtime, li creo io
                        ChannelConfiguration firstc = this.ChannelsConfiguration.GetFirstEnabled();
                        if (firstc != null)
                        {
                            RuntimeChannelsConfiguration.Channels.Add(firstc);
                            firstc.Name = "CH0_Scada";
                            ChannelsConfiguration.Save(this.m_projectpath.FullName + "\\exe\\Channels.xml", this.RuntimeChannelsConfiguration);
                        }
                    }
                    else    //il canale già c'è ed è usato dal runtime
                    {    
                        // With an existing runtime channel, only the transport settings are copied
                        // onto it, and only when the editor has an enabled channel of the same
                        // kind, serial or TCP; exe\Channels.xml is then written again.
                        ChannelConfiguration c = RuntimeChannelsConfiguration.GetFirstEnabled();   //il canale in uso
                        // If the runtime list has no enabled channel, c is null, both type tests
                        // fail, editorcom stays null, and the file is left as it is.
                        ChannelConfiguration editorcom = null;                                                                        //la corrispondente configurazione da salvare
                        if(c is SerialChannelConfiguration)   
                            editorcom = this.ChannelsConfiguration.GetFirstSerialEnabled();
                        else if(c is TCPChannelConfiguration)
                            editorcom = this.ChannelsConfiguration.GetFirstTCPEnabled();

                        if (editorcom != null)
                        {
                            if (c is SerialChannelConfiguration && editorcom is SerialChannelConfiguration)
                            {
                                (c as SerialChannelConfiguration).PortName = (editorcom as SerialChannelConfiguration).PortName;
                                (c as SerialChannelConfiguration).BaudRate = (editorcom as SerialChannelConfiguration).BaudRate;
                                (c as SerialChannelConfiguration).StopBits = (editorcom as SerialChannelConfiguration).StopBits;
                                (c as SerialChannelConfiguration).Parity = (editorcom as SerialChannelConfiguration).Parity;
                                (c as SerialChannelConfiguration).DataBits = (editorcom as SerialChannelConfiguration).DataBits;
                                c.ProtocolsParameters = editorcom.ProtocolsParameters;
                            }
                            else if (c is TCPChannelConfiguration && editorcom is TCPChannelConfiguration)
                            {
                                (c as TCPChannelConfiguration).Port = (editorcom as TCPChannelConfiguration).Port;
                                (c as TCPChannelConfiguration).Address = (editorcom as TCPChannelConfiguration).Address;
                                c.ProtocolsParameters = editorcom.ProtocolsParameters;
                            }
                            ChannelsConfiguration.Save(this.m_projectpath.FullName + "\\exe\\Channels.xml", this.RuntimeChannelsConfiguration);
                        }
                    }
                }
                catch { result = false; }


                try
                {
                    AccessPolicy.Save(m_projectpath.FullName + "\\Exe\\Users.xml", this.UserConfiguration);
                }
                catch { result = false; }

                try
                {
                    AlarmDispatcher.Save(m_projectpath.FullName + "\\AlarmsConfiguration.xml", this.AlarmConfiguration);
                }
                catch { result = false; }

                try
                {
                    this.PlantConfiguration.Save(m_projectpath.FullName + "\\Exe\\configuration.xml");
                }
                catch { result = false; }

                // The dashboards go back to Dashboards\*.xml, where Load reads them.
                try
                {
                    // The folder is created when missing. A dashboard with no FileName, such as
                    // one created in the editor, is written under its Name.
                    Directory.CreateDirectory(m_projectpath.FullName + "\\Dashboards");
                    foreach (SelriVo.Serialization.Dashboard d in Dashboards)
                        SelriVo.Serialization.Dashboard.Save(m_projectpath.FullName + "\\Dashboards\\" + (d.FileName ?? d.Name) + ".xml", d);
                }
                catch { result = false; }

                //salva la configurazione di start up
                result &= StartUpConfiguration.Save(m_projectpath.FullName + "\\Exe\\startup.xml");

                return result;
            }
            else return false;
        }
        /// <summary>
        /// salva un singolo sinottico con le sue proprietà ad esso associate
        /// </summary>
        /// <param name="synoptic"></param>
        public void SaveSynoptic(WPFSynoptic synoptic)
        {
            // Two paths: through the cached XamlFile when the synoptic is open in the designer, or
            // by editing the file text directly.
            try
            {
                //mette altre proprietà dei sinottici nei tag personalizzati
                //non usati dall utilizzatore in modo che siano poi recuperate al successivo caricamento
                XamlFile xf = null;
                foreach (XamlFile x in XamlSynoticsFiles.Values)
                    if (x.GetPath.ToLower() == synoptic.XamlPath.ToLower())
                    {
                        xf = x;
                        break;
                    }

                if (xf != null)
                {
                    bool changed1 = false;
                    bool changed2 = false;
                    // The two ref flags let the file be saved only when either call reports a
                    // change.
                    xf.m_root.ModifyProperty("Order", synoptic.Order, ref changed1);
                    xf.m_root.ModifyProperty("Group", synoptic.Area, ref changed2);
                    if (changed1 || changed2)
                        xf.Save();
                }
                else
                {
                    StreamReader rd = new StreamReader(synoptic.XamlPath);
                    string s = rd.ReadToEnd();
                    rd.Close();
                    //cerca il parametro di ordine e lo cambia con quello richiesto
                    Regex order = new Regex(" Order=\"[a-zA-Z0-9 _]*\"", RegexOptions.IgnoreCase);
                    if (order.IsMatch(s))
                    {
                        s = order.Replace(s, " Order=\"" + synoptic.Order.ToString() + "\"");
                        StreamWriter wr = new StreamWriter(synoptic.XamlPath);
                        wr.Write(s);
                        wr.Close();
                    }
                    //cerca il parametro di area e lo cambia con quello richiesto
                    order = new Regex(" Group=\"[a-zA-Z0-9 _]*\"", RegexOptions.IgnoreCase);
                    if (order.IsMatch(s))
                    {
                        s = order.Replace(s, " Group=\"" + synoptic.Area + "\"");
                        StreamWriter wr = new StreamWriter(synoptic.XamlPath);
                        wr.Write(s);
                        wr.Close();
                    }
                }
            }
            catch { }
        }
        /// <summary>
        /// modifica le aree usate per effetto della modifica di un area nell editor delle aree
        /// </summary>
        /// <param name="oldarea"></param>
        /// <param name="newarea"></param>
        public void ReplaceAreas(string oldarea, string newarea)
        {
            // Each synoptic has its own try, so a file that fails to read or write doesn't stop
            // the others.
            foreach (WPFSynoptic synoptic in this.Synoptics)
            {
                try
                {
                    // The area is renamed in memory first. The cached-file path below then writes
                    // Group for every synoptic whose Area is newarea, including ones that already
                    // had it.
                    if (synoptic.Area == oldarea)
                        synoptic.Area = newarea;

                    //mette altre proprietà dei sinottici nei tag personalizzati
                    //non usati dall utilizzatore in modo che siano poi recuperate al successivo caricamento
                    XamlFile xf = null;
                    foreach (XamlFile x in XamlSynoticsFiles.Values)
                        if (x.GetPath.ToLower() == synoptic.XamlPath.ToLower())
                        {
                            xf = x;
                            break;
                        }

                    if (xf != null)
                    {
                        bool changed = false;
                        if (synoptic.Area == newarea)
                            xf.m_root.ModifyProperty("Group", newarea, ref changed);
                        if (changed)
                            xf.Save();
                    }
                    else
                    {

                        StreamReader rd = new StreamReader(synoptic.XamlPath);
                        string s = rd.ReadToEnd();
                        rd.Close();
                        //cerca il parametro di area e lo cambia con quello richiesto
                        Regex r = new Regex("Group=\"" + oldarea + "\"", RegexOptions.IgnoreCase);
                        if (r.IsMatch(s))
                        {
                            s = r.Replace(s, "Group=\"" + newarea + "\"");
                            StreamWriter wr = new StreamWriter(synoptic.XamlPath);
                            wr.Write(s);
                            wr.Close();
                        }
                    }
                }
                catch{}
            }
        }
        /// <summary>
        /// compila il progetto
        /// </summary>
        /// <returns>true se il progetto viene costruito senza errori, false se ci sono errori</returns>
        public bool Build()
        {
            if (this.m_vsproject != null)
            {
                // Saves first so the build compiles the current XAML and writes the current
                // configuration. Save's result is not checked, so the build goes on even after a
                // reported failure.
                this.Save();

                //rigenera le dll del sistema nella directory dll del progetto
                String dest = this.m_projectpath.FullName + "\\dll";
                String execpath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
                try
                {
                    //chiude tutti i processi eseguiti
                    foreach (System.Diagnostics.Process p in System.Diagnostics.Process.GetProcessesByName("SelriVo"))
                        p.Kill();                        
                   
                }
                catch { }

                try
                {
                    // The server executable goes to dll first and is then copied from there into
                    // Exe, so both copies match. A failure on any of these three copies skips the
                    // ones after it.
                    File.Copy(execpath + "\\SelriVo Server.exe", dest + "\\SelriVo Server.exe", true);
                    File.Copy(dest + "\\SelriVo Server.exe", m_projectpath.FullName + "\\Exe\\SelriVo Server.exe", true);
                    File.Copy(execpath + "\\LorleLor.dll", dest + "\\LorleLor.dll", true);
                }
                catch { } 
                try
                {
                    File.Copy(execpath + "\\SelriVo.Icons.dll", dest + "\\SelriVo.Icons.dll", true);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\SelriVo.Runtime.dll", dest + "\\SelriVo.Runtime.dll", true);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\WPFToolkit.dll", dest + "\\WPFToolkit.dll", true);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\WPFToolkit.dll", m_projectpath.FullName + "\\Exe\\WPFToolkit.dll", true);
                }
                catch{}
                try
                {
                    // Databases and the alarm sound are copied with overwrite off. When the file
                    // already exists the copy throws and is ignored, which keeps any data from an
                    // earlier run.
                    File.Copy(execpath + "\\SilverEyedb.mdb", m_projectpath.FullName + "\\Exe\\SilverEyedb.mdb", false);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\DataLogger.mdb", m_projectpath.FullName + "\\Exe\\DataLogger.mdb", false);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\Alarm.mp3", m_projectpath.FullName + "\\Exe\\Alarm.mp3", false);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\SelriVo.LocalAgent.exe", m_projectpath.FullName + "\\Exe\\SelriVo.LocalAgent.exe", true);
                }
                catch { }

                try
                {
                    // Exe\Plants.xml is rewritten on every build with a single entry whose name
                    // and description come from the OPC configuration; the other fields are fixed
                    // values.
                    PlantsList list = new PlantsList();
                    PlantDescriptor d = new PlantDescriptor();
                    d.ApplicationName = "Scada";
                    d.Name = OPCConfiguration.PlantName;
                    d.Description = OPCConfiguration.PlantDescription;
                    d.LicenseName = "Admin";
                    d.XAPFileName = "";
                    d.Version = 100;
                    list.Plants.Add(d);
                    PlantsList.Save(this.ProjectPath + "\\Exe\\Plants.xml", list);
                }
                catch { }

                //genera il file eseguibile
                this.m_vsproject.SetProperty("Configuration", "Release");
                // Each build is set to Release for x86 before it starts.
                this.m_vsproject.SetProperty("Platform", "x86");

                // Each build logs to build.log in the project folder. The logger is registered for
                // this build only, and every logger is removed from the engine afterwards, so
                // repeated builds don't stack loggers.
                FileLogger logger = new FileLogger();
                logger.Parameters = "logfile=" + Path.Combine(this.m_projectpath.FullName, "build.log");
                this.m_engine.RegisterLogger(logger);
                bool result = this.m_vsproject.Build();                
                this.m_engine.UnregisterAllLoggers();
                return result;
            }
            else return false;
        }

        /// <summary>
        /// Calls a public parameterless method named CheckAndSyncroItems on
        /// EditorHelper.ModuloSketchProject by reflection, and does nothing when that object is
        /// null. If the object has no such method, GetMethod returns null and Invoke throws; inside
        /// Save, that ends its first try block early.
        /// </summary>
        private void CheckAndSyncroItems()
        {
            if (EditorHelper.ModuloSketchProject != null)
            {
                EditorHelper.ModuloSketchProject.GetType().GetMethod("CheckAndSyncroItems").Invoke(EditorHelper.ModuloSketchProject, null);
            }
        }

        /// <summary>
        /// esegue un file di progetto già compilato (devi poter eseguire il build prima di poter 
        /// eseguire un progetto
        /// </summary>
        public bool Run()
        {
            // Returns false before any project folder is set.
            if (this.m_projectpath != null)
            {
                try
                {
                    // This only starts Exe\SelriVo.exe. It returns false if the file isn't there,
                    // so the project must already be built. The process is not waited on.
                    this.m_process = System.Diagnostics.Process.Start(Path.Combine(this.m_projectpath.FullName, "Exe\\SelriVo.exe"));
                    return true;
                }
                catch
                {
                    return false;
                }                                
            }
            else return false;
        }
        /// <summary>
        /// crea un nuovo progetto
        /// </summary>
        /// <param name="projectpath">percorso e nome del file di progetto</param>
        /// <returns></returns>
        public static WPFProject CreateProject(String projectpath)
        {
            // Folder of the entry assembly, the source of every runtime file copied below.
            String execpath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
            // Uses the default constructor, so the new project starts with empty configurations
            // and a default user.
            WPFProject project = new WPFProject();
            // The project folder is the directory part of projectpath and is created when missing.
            project.m_projectpath = new DirectoryInfo(Path.GetDirectoryName(projectpath));
            if (!project.m_projectpath.Exists)
                project.m_projectpath.Create();
            String str = project.m_projectpath.FullName;

            StreamWriter wr = null;

            //salva il file di progetto
            try
            {
                // Template files are written in order: project file, App.xaml, App.xaml.cs, the
                // four folders, then the Properties files. The first failure shows a message and
                // returns null, leaving any files already written on disk.
                wr = new StreamWriter(projectpath);
                wr.Write(VsWPFResources.DEFAULT_PROJECT45_FILE);                
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            //salva app.xaml
            try
            {
                wr = new StreamWriter(Path.Combine(str, "App.xaml"));
                wr.Write(VsWPFResources.DEFAULT_APP_XAML);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            //salva app.xaml.cs
            try
            {
                wr = new StreamWriter(Path.Combine(str, "App.xaml.cs"));
                wr.Write(VsWPFResources.DEFAULT_APP_CS);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            String propertiespath, ddllpath;
            //crea le cartelle
            try
            {
                DirectoryInfo dir = new DirectoryInfo(Path.Combine(str, "Images"));
                dir.Create();
                DirectoryInfo dir2 = new DirectoryInfo(Path.Combine(str, "Properties"));
                dir2.Create();
                propertiespath = dir2.FullName;
                DirectoryInfo dir3 = new DirectoryInfo(Path.Combine(str, "dll"));
                dir3.Create();
                ddllpath = dir3.FullName;
                DirectoryInfo dir4 = new DirectoryInfo(Path.Combine(str, "Exe"));
                dir4.Create();
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFOLDERS);
                return null;
            }
            //salva assemblyinfo.cs
            try
            {
                wr = new StreamWriter(Path.Combine(propertiespath, "AssemblyInfo.cs"));
                wr.Write(VsWPFResources.DEFAULT_ASSEMBLYINFO_CS);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            //salva Settings.settings
            try
            {
                wr = new StreamWriter(Path.Combine(propertiespath, "Settings.settings"));
                wr.Write(VsWPFResources.DEFAULT_SETTINGS);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            //salva Settings.designer.cs
            try
            {
                wr = new StreamWriter(Path.Combine(propertiespath, "Settings.Designer.cs"));
                wr.Write(VsWPFResources.DEFAULT_SETTINGS_DESIGNER);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTCREATEPROJECTFILE);
                return null;
            }
            finally
            {
                if (wr != null)
                    wr.Close();
            }
            //carica il file di progetto appena preparato
            try
            {
                // Loads the file just written into a project on this object's own engine,
                // replacing the unbacked project from the constructor. A load failure also returns
                // null.
                project.m_vsproject = new Microsoft.Build.BuildEngine.Project(project.m_engine);
                project.m_vsproject.Load(projectpath);
            }
            catch
            {
                EditorHelper.AddMessage(DesignerIconResources.MESSAGE_CANNOTLOADPROJECTFILE);
                return null;
            }
            //copia tutti i file necessari
            try
            {
                // From here on a failed copy shows a message but does not stop creation, and the
                // LocalAgent copy fails silently; the project is returned either way.
                try
                {
                    File.Copy(execpath + "\\Alarm.mp3", Path.Combine(str, "Exe") + "\\Alarm.mp3", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "Alarm.mp3"));
                }
                try
                {
                    File.Copy(execpath + "\\SelriVo.LocalAgent.exe", Path.Combine(str, "Exe") + "\\SelriVo.LocalAgent.exe", true);
                }
                catch { }
                try
                {
                    File.Copy(execpath + "\\SelriVo Server.exe", ddllpath + "\\SelriVo Server.exe", true);
                    File.Copy(execpath + "\\LorleLor.dll", ddllpath + "\\LorleLor.dll", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "SelriVo Server.exe"));
                }
                try
                {
                    File.Copy(execpath + "\\SelriVo.Icons.dll", ddllpath + "\\SelriVo.Icons.dll", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "SelriVo.Icons.dll"));
                }
                try
                {
                    File.Copy(execpath + "\\SelriVo.Runtime.dll", ddllpath + "\\SelriVo.Runtime.dll", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "SelriVo.Runtime.dll"));
                }
                try
                {
                    File.Copy(execpath + "\\WPFToolkit.dll", ddllpath + "\\WPFToolkit.dll", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "WPFToolkit.dll"));
                }
                try
                {
                    File.Copy(execpath + "\\SelriVo.ico", str + "\\SelriVo.ico", true);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "SelriVo.ico"));
                }
                try
                {
                    // Database files are copied without overwrite, so databases already in a
                    // reused folder are kept; the copy then throws and only the message appears.
                    File.Copy(execpath + "\\SilverEyedb.mdb", Path.Combine(str, "Exe") + "\\SilverEyedb.mdb", false);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "SelriVodb.mdb"));
                }
                try
                {
                    File.Copy(execpath + "\\DataLogger.mdb", Path.Combine(str, "Exe") + "\\DataLogger.mdb", false);
                }
                catch
                {
                    EditorHelper.AddMessage(String.Format(DesignerIconResources.MESSAGE_CANNOTCOPYFILE, "DataLogger.mdb"));
                }
            }
            catch
            {
                return null;
            }
                        
            return project;
        }
        /// <summary>
        /// Crea un file xaml vuoto nella cartella del progetto
        /// </summary>
        /// <param name="name">nome del sinottico, come apparirà anche nel file xaml</param>
        /// <param name="remark">note del sinottico</param>
        /// <param name="project">progetto in cui aggiungerlo nell array dei sinottici</param>
        /// <returns></returns>
        private static WPFSynoptic CreateSynoptic(String path, String name, string remark, WPFProject project, string syntype)
        {
            StreamWriter wtr = null;
            //crea e aggiunge il file xaml
            try
            {
                // The template is chosen by syntype: touch, touch10, touch5 or widget, and
                // anything else, including an empty string, gives the default page. %Order%
                // becomes the current synoptic count, so in a project with 3 synoptics the new
                // page gets Order 3. Reading Synoptics here can trigger the first scan.
                wtr = new StreamWriter(Path.Combine(path, name + ".xaml"));
                if(syntype == "touch")
                    wtr.Write(VsWPFResources.DEFAULT_SYNOPTICTOUCH_XAML.Replace("%Name%", name).Replace("%Order%", project.Synoptics.Count.ToString()));
                else if (syntype == "touch10")
                    wtr.Write(VsWPFResources.DEFAULT_SYNOPTICTOUCH10_XAML.Replace("%Name%", name).Replace("%Order%", project.Synoptics.Count.ToString()));
                else if (syntype == "touch5")
                    wtr.Write(VsWPFResources.DEFAULT_SYNOPTICTOUCH5_XAML.Replace("%Name%", name).Replace("%Order%", project.Synoptics.Count.ToString()));
                else if (syntype == "widget")
                    wtr.Write(VsWPFResources.DEFAULT_SYNOPTICWIDGET_XAML.Replace("%Name%", name).Replace("%Order%", project.Synoptics.Count.ToString()));
                else
                    wtr.Write(VsWPFResources.DEFAULT_SYNOPTIC_XAML.Replace("%Name%", name).Replace("%Order%", project.Synoptics.Count.ToString()));
            }
            catch
            {
                return null;
            }   
            finally{
                if(wtr != null)
                    wtr.Close();
            }
            //crea e aggiunge il file xaml.cs
            try
            {
                wtr = new StreamWriter(Path.Combine(path, name + ".xaml.cs"));
                wtr.Write(VsWPFResources.DEFAULT_SYNOPTIC_CS.Replace("Sinottico", name));
            }
            catch
            {
                return null;
            }
            finally
            {
                if (wtr != null)
                    wtr.Close();
            }

            //aggiorna il file di progetto con il sinottico
            try
            {
                // The .xaml goes in as a Page built by MSBuild:Compile and the .xaml.cs as Compile
                // depending on it, both in one new item group, and the .csproj is saved at once. A
                // failure at any step returns null, but files already written stay on disk.
                BuildItemGroup group = project.m_vsproject.AddNewItemGroup();
                BuildItem item = group.AddNewItem("Page", name + ".xaml");
                item.SetMetadata("SubType", "Designer");
                item.SetMetadata("Generator", "MSBuild:Compile");
                item = group.AddNewItem("Compile", name + ".xaml.cs");
                item.SetMetadata("DependentUpon", name + ".xaml");

                project.m_vsproject.Save(project.m_projectpath + "\\Scada45.csproj");
            }
            catch
            {
                return null;
            }
            //aggiunge il sinottico nell array interno
            WPFSynoptic syn = new WPFSynoptic(name, remark, path);
            project.Synoptics.Add(syn);
            return syn; //ritorna il sinottico creato
        }
        /// <summary>
        /// restituisce il riferimento ad una risorsa immagine interna del progetto
        /// e crea la cartella delle immagini se non esiste
        /// </summary>
        /// <param name="resname"></param>
        /// <returns></returns>
        public System.Windows.Media.ImageSource GetImageResource(string resname)
        {
            // An empty name returns null. The Images folder is created when missing, so the file
            // search below doesn't fail.
            if (resname == "") return null;
            String path = m_projectpath.FullName + @"\Images\";
            DirectoryInfo dir = new DirectoryInfo(path);
            if (!dir.Exists)
                dir.Create();
            bool found = false;
            String resp = "";
            // The name is matched ignoring case, and the file's real name is used to build the
            // path.
            foreach (FileInfo fi in dir.GetFiles())
            {
                if (fi.Name.ToLower() == resname.ToLower())
                {
                    resp = fi.Name;
                    found = true;
                    break;
                }
            }
            if (found)
            {
                String filename = path + resp;
                System.Windows.Media.Imaging.BitmapImage b = new System.Windows.Media.Imaging.BitmapImage();
                // BitmapImage.UriSource must be in a BeginInit/EndInit block
                b.BeginInit();
                // OnLoad reads the whole image at EndInit, so the file is not held open and Save
                // can still delete it or AddImageResource overwrite it. IgnoreImageCache makes WPF
                // read the file again rather than reuse a cached picture for the same URI, so a
                // replaced image shows its new content.
                b.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;
                b.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache;
                b.UriSource = new Uri(filename);
                b.EndInit();
                return b;
            }
            else
                return null;
            
        }
        
        public void RemoveImageResource(string resname)
        {

        }
        /// <summary>
        /// aggiunge un immagine sorgente al progetto, copiandola
        /// nella cartella delle immagini del progetto
        /// </summary>
        /// <param name="originalsourcepath">Se referenzio abc.jpg, deve essere passato
        /// come argomento il percorso completo dell immagine
        /// </param>
        public bool AddImageResource(string originalsourcepath)
        {
            try
            {
                // The copy keeps the source file name and overwrites any image of that name in
                // Images. No project item is added here: Save creates Resource items only for
                // images a synoptic references and deletes the other image files, so an image must
                // be placed on a synoptic before the next Save to survive. A missing Images folder
                // or an unreadable source returns false.
                String resname = Path.GetFileName(originalsourcepath);
                String path = m_projectpath.FullName + @"\Images\" + resname;
                File.Copy(originalsourcepath, path, true);
                return true;
            }
            catch { return false; }
        }

        public WPFSynoptic AddNewSynoptic(String initialradix, string syntype)
        {
            String synname = "";
            String computed = "";
            //calcola il primo nome di sinottico libero
            if (initialradix.Contains("?"))
            {
                {
                    // Tries n = 1 to 999 in place of ?, comparing with spaces as underscores and
                    // ignoring case. With the radix "Page ?" and Page_1 already present, Page 1 is
                    // taken, Page 2 is free, and the loop stops there. If all 999 are taken,
                    // computed keeps the last value, Page 999. A radix without ? is used as given,
                    // with no uniqueness check.
                    bool found;
                    for (int n = 1; n < 1000; n++)
                    {
                        found = false;
                        computed = initialradix.Replace("?", n.ToString());
                        foreach (WPFSynoptic s in this.Synoptics)
                        {
                            if (s.Name.ToUpper() == computed.Replace(' ', '_').ToUpper())
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            break;
                        }
                    }
                }
                synname = computed;
            }
            else synname = initialradix;

            // Spaces become underscores, as the uniqueness check already compared them.
            synname = synname.Replace(' ', '_');            
            // The name also serves as the remark, and the page is created in the project folder.
            return WPFProject.CreateSynoptic(this.m_projectpath.FullName, synname, synname, this, syntype);
        }

        public void RemoveSynoptic(string name)
        {
            // Finds the synoptic by name, ignoring case; an unknown name does nothing.
            WPFSynoptic syn = null;
            foreach (WPFSynoptic s in this.Synoptics)
                if (s.Name.ToUpper() == name.ToUpper())
                {
                    syn = s;
                    break;
                }

            if(syn != null)
            {
                BuildItem xaml = null;
                BuildItem xamlcs = null;
                // Every item group is searched for Includes equal to name.xaml and name.xaml.cs,
                // ignoring case; with several matches the last one wins.
                foreach (BuildItemGroup group in this.m_vsproject.ItemGroups)
                {
                    foreach (BuildItem item in group)
                    {
                        if (item.Include.ToUpper() == (syn.Name + ".xaml").ToUpper())
                            xaml = item;
                        if (item.Include.ToUpper() == (syn.Name + ".xaml.cs").ToUpper())
                            xamlcs = item;
                    }
                }
                //rimuove dal progetto ed elimina i file di design e codice
                if (xaml != null)
                {
                    // Files on disk are deleted only when the .xaml item was found. The
                    // code-behind path is XamlPath with .cs appended.
                    this.m_vsproject.RemoveItem(xaml);
                    try
                    {
                        File.Delete(syn.XamlPath + ".cs");
                        File.Delete(syn.XamlPath);
                    }
                    catch { }
                }
                if (xamlcs != null)
                {
                    this.m_vsproject.RemoveItem(xamlcs);
                }
                //salva il file di progetto
                this.m_vsproject.Save(this.m_projectpath.FullName + "\\Scada45.csproj");
                
                // After the .csproj is saved, the synoptic leaves the cached list, and its
                // XamlFile, if any, leaves the cache, whose key must equal XamlPath exactly.
                this.Synoptics.Remove(syn);
                this.XamlSynoticsFiles.Remove(syn.XamlPath);
            }
        }

        /// <summary>
        /// porta una copia completa di questo progetto in silverlight assieme alle images
        /// nelle opportune cartelle
        /// </summary>
        /// <param name="SLProject"></param>
        public void Syncro(SilverlightProject SLProject)
        {
            try
            {
                // Each synoptic is recreated by name in the Silverlight project with an empty
                // type, and then images are copied. A picture goes to SLProject only when some
                // project item's Include equals its bare file name, ignoring case, and it goes
                // once for each such item. Any exception ends the sync without saving SLProject.
                if (SLProject != null)
                {
                    foreach (WPFSynoptic synoptic in this.Synoptics)
                        SilverlightProject.CreateSynoptic(SLProject.ProjectPath, synoptic.Name, SLProject, "");
                    //copia effettivamente le immagini nelle cartelle
                    DirectoryInfo img = new DirectoryInfo(this.ProjectPath + @"\Images");
                    foreach (FileInfo fi in img.GetFiles())
                        foreach (BuildItemGroup group in this.m_vsproject.ItemGroups)
                        {
                            foreach (BuildItem item in group)
                            {
                                if (item.Include.ToUpper() == fi.Name.ToUpper())
                                    SLProject.AddImageResource(fi.FullName);
                            }
                        }
                    //bisogna salvare il progetto
                    SLProject.Save(this);
                }
            }
            catch { }
        }
        /// <summary>
        /// cambia il codice PLC nei tag delle variabili
        /// </summary>
        /// <param name="newcode"></param>
        /// <param name="oldcode"></param>
        public void ChangePLCCode(byte newcode, byte oldcode)
        {
            // Equal codes return at once. Otherwise the address text is PLC_, then the code as two
            // hex digits, then H: old code 10 and new code 31 turn PLC_0AH into PLC_1FH.
            if (newcode == oldcode) return; //non si deve cambiare nulla
            //aggiorna il codice della PLC nella configurazione di ogni variabile
            foreach (OPCItemElement item in OPCConfiguration.Items)
                if (item.DDCCode == oldcode)
                {
                    // Only items whose DDCCode equals the old code are touched. Their ItemID is
                    // rewritten when it contains the old address, and DDCCode is set to the new
                    // code either way.
                    String oldaddr = "PLC_" + (String.Format("{0:X2}H", oldcode));
                    String newaddr = "PLC_" + (String.Format("{0:X2}H", newcode));
                    if (item.ItemID != null && item.ItemID != "" && item.ItemID.Contains(oldaddr))
                        item.ItemID = item.ItemID.Replace(oldaddr, newaddr);

                    item.DDCCode = newcode;
                }

            // The OPC and alarm files are written right away, not at the next Save.
            this.OPCConfiguration.Save(this.ProjectPath);

            //rieffettua il controllo anche sugli allarmi
            foreach (Alarm alarm in this.AlarmConfiguration.Alarms)
                {
                    // Alarms carry no code field here, so every alarm whose Tag contains the old
                    // address text is rewritten.
                    String oldaddr = "PLC_" + (String.Format("{0:X2}H", oldcode));
                    String newaddr = "PLC_" + (String.Format("{0:X2}H", newcode));
                    if (alarm.Tag != null && alarm.Tag != "" && alarm.Tag.Contains(oldaddr))
                        alarm.Tag = alarm.Tag.Replace(oldaddr, newaddr);
                }
            AlarmDispatcher.Save(this.ProjectPath + "\\AlarmsConfiguration.xml", this.AlarmConfiguration);

            //porta il cambiamento dell indirizzo PLC su tutti i sinottici

            foreach (WPFSynoptic syn in this.Synoptics)
            {
                StreamReader rd = null;
                StreamWriter wr = null;
                try
                {
                    //prende il codice xaml di partenza
                    rd = new StreamReader(syn.XamlPath);
                    string code = rd.ReadToEnd();
                    
                    String oldaddr = "PLC_" + (String.Format("{0:X2}H", oldcode));
                    String newaddr = "PLC_" + (String.Format("{0:X2}H", newcode));
                    // In the XAML, every occurrence of the old address is replaced as plain,
                    // case-sensitive text; a file that fails is closed and skipped.
                    code = code.Replace(oldaddr, newaddr);

                    rd.Close(); rd = null;

                    wr = new StreamWriter(syn.XamlPath);
                    wr.Write(code);
                    wr.Close(); wr = null;
                }
                catch
                {
                    if (rd != null)
                        rd.Close();
                    if (wr != null)
                        wr.Close();
                }
            }
            // The cache emptied is the one on EditorHelper.CurrentProject; its XamlFile objects
            // hold XAML read before this rewrite.
            EditorHelper.CurrentProject.XamlSynoticsFiles.Clear();
        }

        /// <summary>
        /// Restituisce true se le configurazioni in memoria sono modificate
        /// rispetto al disco
        /// </summary>
        /// <returns></returns>
        public bool IsChanged()
        {
            MemoryStream opcmem = new MemoryStream();
            MemoryStream opcondisk = new MemoryStream();
            XMLSerializer<OPCConfiguration>.Serialize(this.OPCConfiguration, opcmem);
            XMLSerializer<OPCConfiguration>.Serialize(XMLSerializer<OPCConfiguration>.Deserialize(this.m_projectpath.FullName + "\\Exe\\opc.xml"), opcondisk);
            // GetBuffer returns the stream's whole internal array, unused capacity included. Both
            // streams are filled the same way, so the length check is a quick exit, and any
            // difference in the written bytes still shows up in the loop.
            byte[] buffmem = opcmem.GetBuffer();
            byte[] buffden = opcondisk.GetBuffer();
            opcmem.Close(); opcondisk.Close();

            if (buffmem.Length != buffden.Length)
                return true;

            // The loop runs from the end, and the first differing byte returns true.
            for (int i = buffmem.Length - 1; i >= 0; i--)
            {
                if (buffmem[i] != buffden[i])
                    return true;
            }

            opcmem = new MemoryStream();
            opcondisk = new MemoryStream();
            // The same check is then made for users.xml and AlarmsConfiguration.xml. Nothing here
            // catches exceptions, so a file that can't be read or parsed throws to the caller.
            AccessPolicy.Save(this.UserConfiguration, opcmem);
            AccessPolicy.Save(AccessPolicy.Load(this.m_projectpath.FullName + "\\Exe\\users.xml"), opcondisk);
            buffmem = opcmem.GetBuffer();
            buffden = opcondisk.GetBuffer();
            opcmem.Close(); opcondisk.Close();

            if (buffmem.Length != buffden.Length)
                return true;

            for (int i = buffmem.Length - 1; i >= 0; i--)
            {
                if (buffmem[i] != buffden[i])
                    return true;
            }
            opcmem = new MemoryStream();
            opcondisk = new MemoryStream();
            AlarmDispatcher.Save(this.AlarmConfiguration, opcmem);
            AlarmDispatcher.Save(AlarmDispatcher.Load(this.m_projectpath.FullName + "\\AlarmsConfiguration.xml"), opcondisk);
            buffmem = opcmem.GetBuffer();
            buffden = opcondisk.GetBuffer();
            opcmem.Close(); opcondisk.Close();

            if (buffmem.Length != buffden.Length)
                return true;

            for (int i = buffmem.Length - 1; i >= 0; i--)
            {
                if (buffmem[i] != buffden[i])
                    return true;
            }
            // Last, each cached XAML page is compared with its file text, with leading and
            // trailing CR and LF trimmed from the file, and the first difference returns true.
            // Channels, plant, startup and dashboard settings are not compared.
            foreach (XamlFile f in XamlSynoticsFiles.Values)
            {
                String content = f.GetXamlCode();
                StreamReader rd = new StreamReader(f.GetPath);
                String content2 = rd.ReadToEnd().Trim(new char[]{'\n', '\r'});
                rd.Close();
                if (content != content2)
                    return true;                
            }
            return false;
        }
        #endregion
    }
}
