using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using SelriVo.Designer;
using SelriVo.IO.Drivers;
using Xunit;

namespace Embedded.Tests.Designer
{
    // Create and save a supervision project in a domain whose entry program stands in the designer's folder
    // (WPFProject copies the runtime's assemblies from the entry program's folder: PLCSketch.exe's).
    public class ProjectJob : MarshalByRefObject
    {
        WPFProject m_project;
        public void Create(string csproj) { m_project = WPFProject.CreateProject(csproj); }
        public void Save() { m_project.Save(); }
    }

    public class SupervisionProjectTests
    {
        // The designer's folder: PLCSketch.exe's, as the build leaves it.
        static readonly string Designer = Path.Combine(Path.GetDirectoryName(typeof(WPFProject).Assembly.Location), "../../../../../006_PLCSketch/src/bin/Release/net48");

        static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "supervision-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        // The exe a new project builds (Exe\SelriVo.exe) starts the client engine at start-up,
        // as the web client's App did (UIEngine.Run).
        [Fact]
        public void NewProjectsAppRunsTheClientEngine()
        {
            string folder = NewFolder();
            WPFProject.CreateProject(Path.Combine(folder, "Scada45.csproj"));

            Assert.Equal("Application_Startup", (string)XElement.Load(Path.Combine(folder, "App.xaml")).Attribute("Startup"));
            Assert.Matches(@"void Application_Startup\(object sender, StartupEventArgs e\)\s*\{\s*UIEngine\.Run\(this\);\s*\}", File.ReadAllText(Path.Combine(folder, "App.xaml.cs")));
            Assert.Contains(typeof(SelriVo.Runtime.UIEngine).GetMethods(), m => m.Name == "Run" && m.IsStatic);
        }

        // An image a page shows, picked in the designer from a file whose name holds a hyphen and
        // a second dot, keeps its file in Images\ when the project is saved.
        [Fact]
        public void SaveKeepsAnImageAPageShowsWhoseFileNameHoldsAHyphenAndASecondDot()
        {
            string folder = NewFolder();
            WPFProject project = WPFProject.CreateProject(Path.Combine(folder, "Scada45.csproj"));
            WPFSynoptic page = project.AddNewSynoptic("Page?", "");
            string picked = Path.Combine(NewFolder(), "pump-1.v2.png");
            File.WriteAllBytes(picked, new byte[] { 0x89, 0x50, 0x4E, 0x47 });
            Assert.True(project.AddImageResource(picked));
            // The image icon, its source set as the synoptic editor sets it.
            string image = XamlCreator.GetXaml(XamlCreator.ObjType.IMAGE).Replace("<sei:ExtendedImage ", "<sei:ExtendedImage BackgroundImageSource=\"/SelriVo;component/Images/" + Path.GetFileName(picked) + "\" ");
            File.WriteAllText(page.XamlPath, File.ReadAllText(page.XamlPath).Replace("</sei:SynopticCanvas>", image + "</sei:SynopticCanvas>"));

            project.Save();

            Assert.True(File.Exists(Path.Combine(folder, "Images", "pump-1.v2.png")));
        }

        // A second page added under a name with a space is given a name of its own, and the
        // first page's files stay as they were, in the supervision and in the web project.
        [Fact]
        public void SecondPageNamedWithASpaceLeavesTheFirstAsItWas()
        {
            string folder = NewFolder();
            WPFProject project = WPFProject.CreateProject(Path.Combine(folder, "Scada45.csproj"));
            project.AddNewSynoptic("Main Page?", "");
            File.AppendAllText(Path.Combine(folder, "Main_Page1.xaml"), "<!-- drawn -->");
            Assert.Equal("Main_Page2", project.AddNewSynoptic("Main Page?", "").Name);
            Assert.EndsWith("<!-- drawn -->", File.ReadAllText(Path.Combine(folder, "Main_Page1.xaml")));

            string web = NewFolder();
            File.WriteAllText(Path.Combine(web, "ScadaWeb45.csproj"), "<Project xmlns=\"http://schemas.microsoft.com/developer/msbuild/2003\"><ItemGroup><Page Include=\"Main_Page1.xaml\" /></ItemGroup></Project>");
            File.WriteAllText(Path.Combine(web, "Main_Page1.xaml"), "<!-- drawn -->");
            SilverlightProject sl = new SilverlightProject();
            Assert.True(sl.Load(Path.Combine(web, "ScadaWeb45.csproj")));
            sl.AddNewSynoptic("Main Page?", "");
            Assert.Equal("<!-- drawn -->", File.ReadAllText(Path.Combine(web, "Main_Page1.xaml")));
            Assert.True(File.Exists(Path.Combine(web, "Main_Page2.xaml")));
        }

        // Saving a project whose runtime already has a channel, after the editor's port is
        // changed, writes the new port to exe\Channels.xml, which the local app reads.
        [Fact]
        public void SaveWritesTheEditorsNewPortToTheRuntimeChannel()
        {
            string folder = NewFolder();
            WPFProject project = WPFProject.CreateProject(Path.Combine(folder, "Scada45.csproj"));
            project.ChannelsConfiguration.Channels.Add(new TCPChannelConfiguration { Port = 502 });
            project.RuntimeChannelsConfiguration.Channels.Add(new TCPChannelConfiguration { Name = "CH0_Scada" });
            Directory.CreateDirectory(Path.Combine(folder, "exe"));   // the folder as the code names it, "Exe" elsewhere

            project.Save();

            Assert.Equal(502, ((TCPChannelConfiguration)ChannelsConfiguration.Load(Path.Combine(folder, "exe", "Channels.xml")).Channels[0]).Port);
        }

        // A created project, and again a saved one, holds in dll\ each assembly its references
        // name and the assemblies of this build those need.
        [Fact]
        public void CreatedAndSavedProjectHoldsTheAssembliesItsReferencesNeed()
        {
            string install = NewFolder();
            foreach (string file in Directory.GetFiles(Designer))
                File.Copy(file, Path.Combine(install, Path.GetFileName(file)));
            AssemblyBuilder entry = AppDomain.CurrentDomain.DefineDynamicAssembly(new AssemblyName("Entry"), AssemblyBuilderAccess.Save, install);
            TypeBuilder type = entry.DefineDynamicModule("Entry", "Entry.exe").DefineType("Entry");
            MethodBuilder main = type.DefineMethod("Main", MethodAttributes.Public | MethodAttributes.Static, typeof(void), Type.EmptyTypes);
            main.GetILGenerator().Emit(OpCodes.Ret);
            type.CreateType();
            entry.SetEntryPoint(main);
            entry.Save("Entry.exe");

            string csproj = Path.Combine(NewFolder(), "Supervision", "Scada45.csproj");
            Directory.CreateDirectory(Path.GetDirectoryName(csproj));
            AppDomain domain = AppDomain.CreateDomain("designer", null, new AppDomainSetup { ApplicationBase = install });
            try
            {
                domain.ExecuteAssembly(Path.Combine(install, "Entry.exe"));
                ProjectJob job = (ProjectJob)domain.CreateInstanceFromAndUnwrap(typeof(ProjectJob).Assembly.Location, typeof(ProjectJob).FullName);
                job.Create(csproj);
                CheckAssemblies(csproj);
                foreach (string file in Directory.GetFiles(Path.Combine(Path.GetDirectoryName(csproj), "dll")))
                    File.Delete(file);
                job.Save();
                CheckAssemblies(csproj);
            }
            finally
            {
                AppDomain.Unload(domain);
                Directory.Delete(install, true);
            }
        }

        // Each HintPath's file, and each assembly it references that this build makes (one beside PLCSketch.exe).
        static void CheckAssemblies(string csproj)
        {
            string folder = Path.GetDirectoryName(csproj);
            string[] hints = Regex.Matches(File.ReadAllText(csproj), "<HintPath>(.*?)</HintPath>").Cast<Match>().Select(m => m.Groups[1].Value.Replace('\\', '/')).ToArray();
            Assert.NotEmpty(hints);
            foreach (string hint in hints)
            {
                Assert.True(File.Exists(Path.Combine(folder, hint)), hint);
                foreach (AssemblyName needed in Assembly.ReflectionOnlyLoadFrom(Path.Combine(folder, hint)).GetReferencedAssemblies())
                    foreach (string extension in new[] { ".dll", ".exe" })
                        if (File.Exists(Path.Combine(Designer, needed.Name + extension)))
                            Assert.True(File.Exists(Path.Combine(folder, "dll", needed.Name + extension)), hint + " needs " + needed.Name);
            }
        }
    }
}
