// Written for this build: tells WPF that Themes/Generic.xaml (the chrome templates) is in this assembly.
using System.Windows;

[assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)]
