using System.Reflection;

// The version the project files carry (version.xml: major * 1000000 + minor * 100000) and that
// opening a project and the update check compare with; 7 as the documents folder names it.
[assembly: AssemblyTitle("PLCSketch")]
[assembly: AssemblyProduct("PLCSketch")]
[assembly: AssemblyVersion("7.0.0.0")]
[assembly: AssemblyFileVersion("7.0.0.0")]
