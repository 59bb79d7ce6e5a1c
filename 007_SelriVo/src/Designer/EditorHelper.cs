using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.IO;
using System.Windows.Shapes;
using System.Xml;
using System.Windows.Controls.Primitives;
using System.Resources;
using System.Drawing.Design;
using System.Text.RegularExpressions;
using System.IO.Compression;
using System.ComponentModel;

namespace SelriVo.Designer
{
    //helper class for designer functionality
    public class EditorHelper
    {        
        public delegate void ModifyBindingDelegate(object sender, ModifyBindingEventArgs e);
        public static event ModifyBindingDelegate ModifyBinding;
        public class ModifyBindingEventArgs
        {
            public string ItemID;
            public string OldItemID;

            public ModifyBindingEventArgs(string newitemid, string olditemid)
            {
                ItemID = newitemid;
                OldItemID = olditemid;
            }
        }

        public class MessageEventHandler : EventArgs
        {
            public string Message;

            public MessageEventHandler(string message)
            {
                Message = message;
            }
        }
        public static event EventHandler<MessageEventHandler> IWantAddMessage;

        //internals
        private static WPFProject m_project;
        private static SilverlightProject m_SLproject;
        private static object m_currentsynoptic; // object, so that EditorHelper loads where WPF does not (Mono)

        public static object ModuloSketchProject;
        // The tele items the property editors offer (PropertyEditor.ItemsCollection).
        public static Dictionary<string, SelriVo.Serialization.OPCItemElement> ItemsCollection = null;

        //properties
        public static SynopticEditor CurrentSynoptic
        {
            get { return (SynopticEditor)EditorHelper.m_currentsynoptic; }
            set { EditorHelper.m_currentsynoptic = value; }
        }
        public static WPFProject CurrentProject
        {
            get { return m_project; }
        }
        public static SilverlightProject CurrentSLProject { get { return m_SLproject; } }

        //methods

        //loads entire project
        public static bool LoadProject(string path)
        {
            m_project = new WPFProject();
            return m_project.Load(path);           
        }

        public static bool LoadSLProject(string path)
        {
            m_SLproject = null;
            return true;
        }
     
        public static void AddMessage(String message)
        {
            // Raised with a null sender. It does nothing when no one has subscribed.
            if (IWantAddMessage != null)
                IWantAddMessage(null, new MessageEventHandler(message));
        }

        //creates entire project
        public static bool CreateNewProject(string path)
        {
            m_project = WPFProject.CreateProject(path);
            return m_project != null;
        }

        public static bool CreateNewSLProject(string path)
        {
            return true;            
        }

        public static bool SaveProject()
        {
            // Returns false when no project is loaded or created, without calling Save.
            return m_project != null && m_project.Save();
        }

        public static bool SaveSLProject()
        {
            return m_SLproject != null && m_SLproject.Save(CurrentProject);
        }
         #region "Methods Get"
        public static string GetDocumentsPath()
        {
            return Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\SelriVo\Modulo Sketch 7";
        }
        #endregion
        #region "Methods Action"

        public static bool BuildProject()
        {
            return m_project.Build();
        }

        #endregion
        public static string GetBuildOutput()
        {
            // A missing or unreadable build.log gives an empty string instead of an exception.
            StreamReader sr = null;
            try
            {
                sr = new StreamReader(System.IO.Path.Combine(CurrentProject.ProjectPath, "build.log"));
                return sr.ReadToEnd();
            }
            catch
            {
                return ""; 
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
        }

              
        public static bool RunProject()
        {
            return m_project.Run();
        }
       


        //loads a a single synoptic
        public static void LoadSynoptic(SynopticEditor synopticcontainer, string path, WPFSynoptic synoptic)
        {
            // The synoptic is loaded only when the container changes, so selecting the current
            // editor again keeps its state.
            if(EditorHelper.m_currentsynoptic != synopticcontainer)
            {
                EditorHelper.m_currentsynoptic = synopticcontainer;
                synopticcontainer.Load(m_project.ProjectPath, path, synoptic);
            }
        }

        public static void StartSimulation()
        {
            CurrentSynoptic.Simulate = true;
        }
        public static void StopSimulation()
        {
            CurrentSynoptic.Simulate = false;
        }

        // workaround for (focus bug) RadDocking docking control during drag & drop
        internal static void LostFocus(FrameworkElement element)
        {
            if (EditorHelper.m_currentsynoptic != null)
                CurrentSynoptic.Focus();
        }

        internal static void PerformModifyBinding(SelriVo.Runtime.SEBinding newbinding, string oldxml)
        {
            string newitemid = "";
            string olditemid = "";
            if (newbinding != null) newitemid = newbinding.ItemID;
            // Line breaks, tabs and spaces around the old markup are stripped first, so the '<'
            // check sees the real first character.
            oldxml = oldxml.Trim(new char[] { '\r', '\n', '\t' }).Trim();
            // Only text that starts as an element is searched for an ItemID. Anything else leaves
            // the old id as an empty string.
            if (oldxml.Length > 1 && oldxml[0] == '<')
            {
                // Takes the first ItemID="..." attribute value. The value may not span a line
                // break, so a broken attribute yields no match.
                Regex rgx = new Regex(@"ItemID=""([^""\n\r]*)""");
                if (rgx.IsMatch(oldxml))
                    olditemid = rgx.Match(oldxml).Groups[1].Value;
            } 

            // Subscribers get a null sender. Either id may be an empty string when there was no
            // binding before or after.
            if (ModifyBinding != null) ModifyBinding(null, new ModifyBindingEventArgs(newitemid, olditemid));
        }


       /// <summary>
       /// Versione 1.0
       /// Syncronize ony xaml file to preview
       ///1.delete all file existing in directory "CloudXaml" 
       ///2.copy from project xaml and cs file
       /// </summary>
        public static bool SyncroSLProject()
        {
            try
            {
                // The preview folder CloudXaml sits inside the project folder. Its files are
                // emptied on every sync, so it mirrors only the current screens.
                DirectoryInfo dirsource = new DirectoryInfo(m_project.ProjectPath);
                DirectoryInfo dirdest = new DirectoryInfo(m_project.ProjectPath + @"\CloudXaml");
                if (!dirdest.Exists)
                    dirdest.Create();

                //delete all file existing in directory
                foreach (FileInfo fl in dirdest.GetFiles())
                    fl.Delete();
                //copy xaml and cs file into use for cloud test
                foreach (FileInfo fl in dirsource.GetFiles("*.xaml"))
                {
                    // App.xaml is skipped, and the case-insensitive compare also catches
                    // "app.xaml".
                    if (fl.Name.ToUpper() != "APP.XAML")
                    {
                        //copy xaml file
                        fl.CopyTo(dirdest.FullName + @"\" + fl.Name, true);
                        //copy cs file
                        if (File.Exists(dirsource.FullName + @"\" + fl.Name + ".cs"))
                        {
                            FileInfo flcs = new FileInfo(dirsource.FullName + @"\" + fl.Name + ".cs");
                            flcs.CopyTo(dirdest.FullName + @"\" + flcs.Name, true);
                        }
                    }
                }
                // Any IO failure returns false, which can leave the preview folder partly copied.
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Build
        /// </summary>
        public static bool BuildSLProject(string dllsource, string zipdestination)
        {
            return m_SLproject != null && m_SLproject.Build(dllsource, zipdestination);
        }

        public static string GetBuildWebOutput()
        {
            StreamReader sr = null;
            try
            {
                sr = new StreamReader(System.IO.Path.Combine(CurrentSLProject.ProjectPath, "build.log"));
                return sr.ReadToEnd();
            }
            catch
            {
                return ""; 
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }
        }

        public static void RunProjectForWeb()
        {
            DirectoryInfo directory = new DirectoryInfo(m_project.ProjectPath);
        }

        internal static string GetNewName(SynopticEditor synopticEditor, FrameworkElement newcontrol)
        {
            // The name is the control's type name plus the first number whose text does not yet
            // appear anywhere in the markup.
            string basename = newcontrol.GetType().Name;
            string xaml = synopticEditor.GetXaml();
            int index = 1;
            // This is a plain substring test. With "Button1" and "Button2" present the result is
            // "Button3". "Button10" alone also blocks "Button1", because it contains that text.
            for (int i = 1; i < Int32.MaxValue; i++)
            {
                if (!xaml.Contains(basename + i.ToString()))
                {
                    index=i;
                    break;
                } 
            }
            return basename + index.ToString();
        }

        public static void CopyDirectory(DirectoryInfo dirsrc, string destinationpath, bool overwrite)
        {
            // CreateDirectory does not fail if the folder already exists. Subfolders are copied
            // recursively before the files at each level.
            Directory.CreateDirectory(destinationpath);
            foreach (DirectoryInfo dirtocopy in dirsrc.GetDirectories())
                CopyDirectory(dirtocopy,destinationpath + @"\" + dirtocopy.Name, overwrite);
            foreach (FileInfo filetocopy in dirsrc.GetFiles())
                filetocopy.CopyTo(destinationpath + @"\" + filetocopy.Name, overwrite);
           
        }

        public static void ExportLocalApp(string name, string path)
        {
            // The export target is path\name. Only the project's EXE folder is copied into it, and
            // existing files are overwritten.
            DirectoryInfo di= new DirectoryInfo(path + @"\" + name);
            if(!di.Exists)
                di.Create();
            CopyDirectory(new DirectoryInfo(m_project.ProjectPath + @"\EXE"), di.FullName, true);                       
        }

        /// <summary>
        /// Check Update Project (VS2013 - VS2015)
        /// Changing CsProj from VS2010 to VS2013
        /// </summary>
        public static bool CheckUpdate(string path)
        {
            string csprojnew = path + @"\Scada45.csproj";
            string csproj = path + @"\Scada.csproj";
            // An upgrade happens only when the new project file is missing and the old one exists.
            // The old file is never changed. In every other case it returns true with nothing to
            // do.
            if (!File.Exists(csprojnew) && File.Exists(csproj))
            {
                StreamReader sr = null;
                StreamWriter sw = null;
                try
                {
                    sr = new StreamReader(csproj);
                    sw = new StreamWriter(csprojnew, false, System.Text.Encoding.UTF8);
                    string text=sr.ReadToEnd();
                    // Capacity is doubled up front so the longer replacement strings need no
                    // regrowth.
                    StringBuilder sb = new StringBuilder(text, text.Length * 2);
                    //Version 45
                    sb.Replace("Project ToolsVersion=\"3.5\"", "Project ToolsVersion=\"4.0\"");
                    sb.Replace("<RequiredTargetFramework>3.5</RequiredTargetFramework>", "<RequiredTargetFramework>4.5</RequiredTargetFramework>");
                    sb.Replace("<TargetFrameworkVersion>v3.5</TargetFrameworkVersion>", "<TargetFrameworkVersion>v4.5</TargetFrameworkVersion>");
                    // System.Xaml is added next to the existing System.Xml reference, because the
                    // newer framework needs it for XAML loading.
                    sb.Replace("<Reference Include=\"System.Xml\" />", "<Reference Include=\"System.Xml\" /> <Reference Include=\"System.Xaml\" />");
                    sw.Write(sb.ToString());
                    sw.Flush();
                    return true;
                }
                catch
                {
                    return false;
                }
                finally
                {
                    if (sr != null)
                        sr.Close();
                    if (sw != null)
                        sw.Close();
                }
            }
            return true;
        }

        /// <summary>
        /// SLCheck Update Project (VS2013 - VS2015)
        /// Changing CsProj from VS2010 to VS2013
        /// </summary>
        public static bool CheckSLUpdate(string path)
        {
            string csprojnew = path + @"\ScadaWeb45.csproj";
            string csproj = path + @"\ScadaWeb.csproj";
            // Same rule as CheckUpdate: the web project file is written only when
            // ScadaWeb45.csproj is missing and ScadaWeb.csproj exists.
            if (!File.Exists(csprojnew) && File.Exists(csproj))
            {
                StreamReader sr = null;
                StreamWriter sw = null;
                try
                {
                    sr = new StreamReader(csproj);
                    sw = new StreamWriter(csprojnew, false, System.Text.Encoding.UTF8);
                    string text = sr.ReadToEnd();
                    StringBuilder sb = new StringBuilder(text, text.Length * 2);
                    //Version 45
                    sb.Replace("Project ToolsVersion=\"3.5\"", "Project ToolsVersion=\"12.0\"");
                    sb.Replace("<TargetFrameworkVersion>v3.5</TargetFrameworkVersion>", "<TargetFrameworkVersion>v5.0</TargetFrameworkVersion>");
                    sb.Replace("$(MSBuildExtensionsPath32)\\Microsoft\\Silverlight\\v3.0\\Microsoft.Silverlight.CSharp.targets", "$(MSBuildExtensionsPath32)\\Microsoft\\Silverlight\\v5.0\\Microsoft.Silverlight.CSharp.targets");
                    sw.Write(sb.ToString());
                    sw.Flush();
                    return true;
                }
                catch
                {
                    return false;
                }
                finally
                {
                    if (sr != null)
                        sr.Close();
                    if (sw != null)
                        sw.Close();
                }
            }
            return true;
        }

    }
}
