using System;
using Microsoft.Build.BuildEngine;
using System.IO;
using System.Diagnostics;
using System.Reflection;
using SelriVo.Designer.VS;
using System.Collections.Generic;
using System.IO.Compression;

namespace SelriVo.Designer
{
    /// <summary>
    /// This class embed all data and actions about a Silverlight project in VS 2010 (loat project and build and debug).
    /// </summary>
    public class SilverlightProject
    {
        /// <summary>
        /// The loaded project
        /// </summary>
        private Project m_vsproject;
        
        /// <summary>
        /// The Silverlight project compilator
        /// </summary>
        private Microsoft.Build.BuildEngine.Engine m_engine;
        
        /// <summary>
        /// The process used to test the application
        /// </summary>
        private Process m_process;
        
        /// <summary>
        /// The path of the project (DirectoryInfo)
        /// </summary>
        private DirectoryInfo m_projectpath;

        /// <summary>
        /// The Silverlight Project constructor
        /// </summary>
        public SilverlightProject()
        {
            // Builds an empty project and engine so the instance is usable before Load is called.
            m_vsproject = new Project();
            // Create the object that will contain the loaded project
            m_engine = new Microsoft.Build.BuildEngine.Engine();
        }

        public SilverlightProject(string path)
        {
        }

        /// <summary>
        /// Load the project from a path
        /// </summary>
        /// <param name="path">The path</param>
        /// <returns>true if the project exist and is valid, false if parameters are wrong</returns>
        public bool Load(string path)
        {
            // Load the engine that compile the project
            m_engine = new Microsoft.Build.BuildEngine.Engine();
            // Load the project
            m_vsproject = new Project(m_engine);
            // Any load failure leaves m_vsproject null, which makes Save, Build and Synoptics take
            // their "no project" paths.
            try
            {
                // Try to load the project
                m_vsproject.Load(path);
                // Save the path of the project
                m_projectpath = new DirectoryInfo(Path.GetDirectoryName(path));
                return true;
            }
            catch
            {
                // If we have problems, clear the object
                m_vsproject = null;
                return false;
            }
        }

        /// <summary>
        /// The path of the project
        /// </summary>
        public string ProjectPath
        {
            get
            {
                return m_projectpath.FullName;
            }
        }

        /// <summary>
        /// The list of the contained synopticis (search the items of the project)
        /// </summary>
        public List<WPFSynoptic> Synoptics
        {
            // A new list is built on every read, from the evaluated items. A name is lowered and
            // cut at ".xaml", so "Pages\Main.xaml" gives the name "pages\main".
            get
            {
                // Create the list
                List<WPFSynoptic> ret = new List<WPFSynoptic>();
                // If the project is valid, enumerate the synopticis
                if (m_vsproject != null)
                {
                    // Read the items of the project
                    foreach (BuildItem obj in m_vsproject.EvaluatedItems)
                    {
                        // Save the name of the item
                        string itemname = obj.Include.ToLower();

                        // If it's xaml and it's not a class, it's a synoptic
                        if (itemname.Contains(".xaml") &&
                            !itemname.Contains(".xaml.cs") &&
                            itemname != "app.xaml")
                        {
                            // Save the radix name of the synoptic
                            string name = itemname.Substring(0, itemname.IndexOf(".xaml"));
                            // Add to the list the synoptic with the project folder
                            ret.Add(new WPFSynoptic(name, name, m_projectpath.FullName));
                        }
                    }
                }
                return ret;
            }
        }

        /// <summary>
        /// Change the xaml of the silverlight project with the files coming from WPF project module
        /// </summary>
        /// <param name="mainproject">The WPF main project</param>
        /// <returns>true if the operation had success</returns>
        public bool Save(WPFProject mainproject)
        {
            // If we have the project
            if (m_vsproject != null)
            {
                // Search the actual executing path
                string execpath = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location);
                // Extract the version of the association DLL
                string iconvers = AssemblyName.GetAssemblyName(execpath + "\\SLdll\\SelriVo.Icons.dll").Version.ToString();
                // Extract the version of the runtime DLL
                string rttvers = AssemblyName.GetAssemblyName(execpath + "\\SLdll\\SelriVo.Runtime.dll").Version.ToString(); 
                // Search the item references
                int refnum = 0;
                foreach (BuildItemGroup grp in m_vsproject.ItemGroups)
                {
                    foreach (BuildItem itm in grp)
                    {
                        // If we have found a reference and is the icons DLL
                        if (itm.Name.ToLower() == "reference" && itm.Include.Contains("SelriVo.Icons"))
                        {
                            // Search for version pattern
                            int a = itm.Include.IndexOf("Version=");
                            int b = a >= 0 ? itm.Include.IndexOf(",", a) : -1;
                            if (b >= a && a >=0)
                            {
                                // Save the orginal version
                                string oldvers = itm.Include.Substring(a + "Version=".Length, b - a - "Version=".Length);
                                // Replace the version value
                                itm.Include = itm.Include.Replace(oldvers, iconvers);
                            }
                            refnum++;
                        }
                        // If we have found a reference and is the runtime DLL
                        else if (itm.Name.ToLower() == "reference" && itm.Include.Contains("SelriVo.Runtime"))
                        {
                            // Search for version pattern
                            int a = itm.Include.IndexOf("Version=");
                            int b = a >= 0 ? itm.Include.IndexOf(",", a) : -1;
                            if (b >= a && a >= 0)
                            {
                                // Save the orginal version
                                string oldvers = itm.Include.Substring(a + "Version=".Length, b - a - "Version=".Length);
                                // Replace the version value
                                itm.Include = itm.Include.Replace(oldvers, rttvers);
                            }
                            refnum++;
                        }
                        // Scanning stops once two matching references have been seen. A second
                        // Icons reference would count toward the two and could leave Runtime
                        // untouched.
                        if (refnum >= 2) 
                            break;
                    }
                    if (refnum >= 2) 
                        break;
                }

                try
                {
                    // Scan the images of the project and add to the project
                    BuildItemGroup grp3 = null;
                    foreach (string imgfile in mainproject.m_images.Values)
                    {
                        grp3 = null;
                        foreach (BuildItemGroup grp in m_vsproject.ItemGroups)
                        {
                            // Only groups holding exactly one Resource item count as image
                            // entries, compared without case. An image not found this way gets its
                            // own new group.
                            if (grp.Count == 1 && grp[0].Name == "Resource" && grp[0].Include.ToLower() == imgfile.ToLower())
                            {
                                // Reserve the image files in the image listener
                                grp3 = grp;
                                break;
                            }
                        }
                        // If I haven't found the image, add it to the item list
                        if (grp3 == null)
                        {
                            BuildItemGroup grp = m_vsproject.AddNewItemGroup();
                            grp.AddNewItem("Resource", imgfile);
                        }
                    }

                    // Scan the images of the project and delete files not existent anymore
                    grp3 = null;
                    // Groups are collected first and removed after the loop, because removing them
                    // while enumerating ItemGroups would change the collection being read.
                    List<BuildItemGroup> torem = new List<BuildItemGroup>();
                    foreach (BuildItemGroup grp in m_vsproject.ItemGroups)
                    {
                        // Only single-item Resource groups under "Images\" are candidates, so
                        // other resources are kept.
                        if (grp.Count == 1 && grp[0].Name == "Resource" && grp[0].Include.Contains("Images\\"))
                        {
                            // If the item is not reserved
                            bool isreserved = false;
                            foreach (string imgfile in mainproject.m_images.Values)
                            {
                                if (grp[0].Include.ToLower() == imgfile.ToLower())
                                {
                                    // Reserve the image files in the image listener
                                    isreserved = true;
                                    break;
                                }
                            }
                            // Remember to remove the item
                            if (!isreserved)
                            {
                                torem.Add(grp);
                            }
                        }
                    }
                    // Remove the images from the project
                    foreach (BuildItemGroup grp in torem)
                    {
                        m_vsproject.RemoveItemGroup(grp);
                    }

                    // Remove not necessary files from the images directory
                    {
                        string imgpath = m_projectpath.FullName + "\\Images\\";
                        // A missing Images folder or a locked file is ignored, so cleanup problems
                        // never stop the project from being saved.
                        try
                        {
                            // Directory exist, so we create the list of the images
                            DirectoryInfo info = new DirectoryInfo(imgpath);
                            // Read every image file to remove unused
                            foreach (FileInfo imgfile in info.GetFiles())
                            {
                                // If is an image file, proceed
                                if (imgfile.Extension.ToLower() == ".png" ||
                                    imgfile.Extension.ToLower() == ".jpg" ||
                                    imgfile.Extension.ToLower() == ".bmp" ||
                                    imgfile.Extension.ToLower() == ".gif")
                                {
                                    // If the item is not reserved
                                    bool isreserved = false;
                                    foreach (string reservedimage in mainproject.m_images.Values)
                                    {
                                        // Matching is by file name only, without case, so a kept
                                        // image in any folder protects a file with the same name
                                        // here.
                                        if (Path.GetFileName(reservedimage).ToLower() == imgfile.Name.ToLower())
                                        {
                                            // Reserve the image files in the image listener
                                            isreserved = true;
                                            break;
                                        }
                                    }
                                    // Remember to remove the item
                                    if (!isreserved)
                                    {
                                        try
                                        {
                                            imgfile.Delete();
                                        }
                                        catch { }
                                    }
                                }
                            }
                        }
                        catch { }
                    }
                }
                catch { }

                m_vsproject.Save(m_projectpath.FullName + "\\ScadaWeb45.csproj");
                return true;
            }
            return false;
        }

        /// <summary>
        /// Compile the project (You must have used <see cref="CopyFromWPF"/> before)
        /// </summary>
        /// <returns>true if the operation had success</returns>
        public bool Build(string dllsource, string zipdestination)
        {
            if (m_vsproject != null)
            {
                try
                {
                    // Removing obj forces a full rebuild instead of reusing stale intermediate
                    // output.
                    if (Directory.Exists(m_projectpath.FullName + "\\obj"))
                        Directory.Delete(m_projectpath.FullName + "\\obj", true);
                }
                catch { }
                // Add the configuration property
                m_vsproject.SetProperty("Configuration", "Release");
			    // Add the platform property
			    m_vsproject.SetProperty("Platform", "AnyCPU");
                // Record the log
                Microsoft.Build.BuildEngine.FileLogger logger = new Microsoft.Build.BuildEngine.FileLogger();
			    logger.Parameters = "logfile=" + Path.Combine(m_projectpath.FullName, "build.log");
			    m_engine.RegisterLogger(logger);
                // Build the project
                bool ret = m_vsproject.Build();
                // Unregister the loger
                m_engine.UnregisterAllLoggers();
                // If the build is ok
                if (ret && dllsource != "" && zipdestination != "")
                {
                    if (File.Exists(m_projectpath.FullName + "\\Xap\\" + zipdestination)) File.Delete(m_projectpath.FullName + "\\Xap\\" + zipdestination);
                    using (ZipArchive file = ZipFile.Open(m_projectpath.FullName + "\\Xap\\" + zipdestination, ZipArchiveMode.Create))
                        file.CreateEntryFromFile(m_projectpath.FullName + "\\Xap\\" + dllsource, dllsource, CompressionLevel.NoCompression);
                }
                return ret;
            }
            return false;
        }

        /// <summary>
        /// Try to run the application under VS
        /// </summary>
        /// <returns>true if the operation had success</returns>
        public bool Run()
        {
            // if we have loaded the silverlight project
            if (m_projectpath != null)
            {
                try
                {
                    // Execute the application
                    m_process = Process.Start(Path.Combine(m_projectpath.FullName, "Exe\\SelriVo.exe"));
                    return true;
                }
                catch
                {
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Remove an image resource from the project, used in the image library
        /// </summary>
        /// <param name="resname">The name of the image resource</param>
        public void RemoveImageResource(string resname)
        {

        }

        /// <summary>
        /// Add an image stream to the image resources of the project, used for the image library
        /// </summary>
        /// <param name="originalsourcepath">The source path</param>
        /// <returns>true if the operation had success</returns>
        public bool AddImageResource(string originalsourcepath)
        {
            try
            {
                // Extract the filename
                string oldfilename = Path.GetFileName(originalsourcepath);
                // Create the path of the destination image
                string destpath = m_projectpath.FullName + "\\Images\\" + oldfilename;
                // Copy the image
                File.Copy(originalsourcepath, destpath, true);

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Add a new synoptic to the project
        /// </summary>
        /// <param name="initialradix">The name of the synoptic, if it contain ? is replaced with a new number not used</param>
        /// <param name="syntype">The type of the synoptic template</param>
        public void AddNewSynoptic(string initialradix, string syntype)
        {
            // Create the unique radix using the parameters
            string realname = "";
            string radix = "";
            // Each "?" is replaced by 1, 2, ... up to 999, and the first name not used by a
            // synoptic is kept. For example, with "Page1" present, "Page?" gives "Page2". The
            // comparison ignores case.
            if (initialradix.Contains("?"))
            {
                // Search an inexistent synoptic
                for (int i = 1; i < 1000; i++)
                {
                    // Search number inexistent in the series
                    bool found = false;
                    radix = initialradix.Replace("?", i.ToString());
                    foreach (WPFSynoptic syn in this.Synoptics)
                    {
                        // If we have found a new synoptic, exit
                        if (syn.Name.ToUpper() == radix.Replace(' ', '_').ToUpper())
                        {
                            // Will be retry with a new value
                            found = true;
                            break;
                        }
                    }
                    // If we haven't found the synoptic, exit
                    if (!found) break;
                }
                realname = radix;
            }
            else
            {
                radix = initialradix;
                realname = initialradix;
            }
            // Spaces become underscores, as the uniqueness check already compared them.
            realname = realname.Replace(' ', '_');
            // Create the files
            CreateSynoptic(m_projectpath.FullName, realname, this, syntype);
        }

        /// <summary>
        /// Create the synoptic template in the specified path, with the name
        /// </summary>
        /// <param name="path">The path where will be created</param>
        /// <param name="name">The name of the synoptic</param>
        /// <param name="project">The silverlight project where it have to be placed</param>
        public static void CreateSynoptic(string path, string name, SilverlightProject project, string syntype)
        {
            StreamWriter writer = null;
            // Create the xaml file
            try
            {
                // The template is chosen by syntype: "touch", "widget", or the default for
                // anything else. "%Name%" in the template becomes the synoptic name.
                writer = new StreamWriter(Path.Combine(path, name + ".xaml"));
                if (syntype == "touch")
                    writer.Write(VsWPFResources.DEFAULT_SYNOPTICTOUCH_XAML.Replace("%Name%", name));
                else if (syntype == "widget")
                    writer.Write(VsWPFResources.DEFAULT_SYNOPTICWIDGET_XAML.Replace("%Name%", name));
                else
                    writer.Write(VsWPFResources.DEFAULT_SYNOPTIC_XAML.Replace("%Name%", name));
            }
            catch
            {
                // If the xaml file cannot be written, the code file and the project entries are
                // skipped.
                return;
            }
            finally
            {
                if (writer != null) writer.Close();
            }
            // Create the code file
            try
            {
                writer = new StreamWriter(Path.Combine(path, name + ".xaml.cs"));
                // The code template's class name token "Sinottico" is replaced with the synoptic
                // name, so it pairs with the xaml.
                writer.Write(VsWPFResources.DEFAULT_SYNOPTIC_CS.Replace("Sinottico", name));
            }
            catch
            {
                return;
            }
            finally
            {
                if (writer != null) writer.Close();
            }
            // Add to the project files
            try
            {
                // Add to the project
                BuildItemGroup grp = project.m_vsproject.AddNewItemGroup();
                // Page
                BuildItem itm = grp.AddNewItem("Page", name + ".xaml");
                itm.SetMetadata("SubType", "Designer");
                itm.SetMetadata("Generator", "MSBuild:MarkupCompilePass1");
                // Cs file
                BuildItem itm2 = grp.AddNewItem("Compile", name + ".xaml.cs");
                // DependentUpon nests the code file under its xaml page in the project.
                itm2.SetMetadata("DependentUpon", name + ".xaml");
                // Save the project
                project.m_vsproject.Save(project.m_projectpath + "\\ScadaWeb45.csproj");
            }
            catch
            {
            }
        }

        /// <summary>
        /// Copies every xaml and cs file except the App pair, overwriting files already in the
        /// project folder.
        /// </summary>
        public void CopyFromWPF(WPFProject WPFProject)
        {
            DirectoryInfo d = new DirectoryInfo(WPFProject.ProjectPath);
            FileInfo[] Files = d.GetFiles("*.xaml");
            foreach (FileInfo file in Files)
            {
                if (file.Name.ToLower() != "app.xaml")
                    file.CopyTo(ProjectPath + "\\" + file.Name, true); 
            }
            Files = d.GetFiles("*.cs");
            foreach (FileInfo file in Files)
            {
                if (file.Name.ToLower() != "app.xaml.cs")
                    file.CopyTo(ProjectPath + "\\" + file.Name, true);
            }
        }

        public void RemoveSynoptic(string name)
        {
            WPFSynoptic Syn = null;
            foreach (WPFSynoptic synoptic in Synoptics)
                if (synoptic.Name.ToUpper() == name.ToUpper())
                {
                    Syn = synoptic;
                    break;
                }
            if (Syn != null)
            {
                BuildItem XamlItem = null;
                BuildItem CSItem = null;
                foreach (BuildItemGroup grp in m_vsproject.ItemGroups)
                    foreach (BuildItem itm in grp)
                    {
                        // Include is compared to the bare name without case, so only items at the
                        // project root match.
                        if (itm.Include.ToUpper() == (Syn.Name + ".xaml").ToUpper())
                            XamlItem = itm;
                        if (itm.Include.ToUpper() == (Syn.Name + ".xaml.cs").ToUpper())
                            CSItem = itm;
                    }
                if (XamlItem != null)
                {
                    m_vsproject.RemoveItem(XamlItem);
                    try
                    {
                        // The code file is deleted before the xaml. An error on either is ignored
                        // once the item has left the project.
                        File.Delete(Syn.XamlPath + ".cs");
                        File.Delete(Syn.XamlPath);
                    }
                    catch { }
                }
                if (CSItem != null)
                    m_vsproject.RemoveItem(CSItem);
                m_vsproject.Save(m_projectpath.FullName + "\\ScadaWeb45.csproj");
                Synoptics.Remove(Syn);
            }
        }

        public static SilverlightProject CreateProject(string projectpath)
        {
            return null;
        }
    }
}
