using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using SelriVo.Designer;
using Xunit;

namespace Embedded.Tests.Designer
{
    // The designer places icons from XamlCreator's snippets, drops tags bound on them
    // and edits them through PropertyEditor's rows. WPF's XAML reader (and the generated exe's markup
    // compile) fail on a member the icon type lacks; Mono's ignores it and WPF can't run here, so the
    // names are looked up in the built assemblies, loaded reflection-only (WPF's from the net48
    // reference pack the build uses).
    public class IconMembersTests
    {
        const string Sei = "sei";
        static readonly string Bin = Path.GetDirectoryName(typeof(XamlCreator).Assembly.Location);
        static readonly Dictionary<short, OpCode> Codes = typeof(OpCodes).GetFields(BindingFlags.Public | BindingFlags.Static)
            .Select(f => (OpCode)f.GetValue(null)).ToDictionary(c => c.Value);

        static IconMembersTests()
        {
            string packages = Environment.GetEnvironmentVariable("NUGET_PACKAGES")
                ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".nuget", "packages");
            string wpf = Directory.GetDirectories(Path.Combine(packages, "microsoft.netframework.referenceassemblies.net48"))
                .Select(d => Path.Combine(d, "build", ".NETFramework", "v4.8")).Last(Directory.Exists);
            Folders = new[] { Bin, wpf, Path.Combine(wpf, "Facades") };
            AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve += (s, e) => Load(new AssemblyName(e.Name).Name, e.Name);
        }

        static string[] Folders;

        // Mono reads a method body only once all its assembly's references are loaded: each built one is
        // loaded with its own.
        static Assembly Load(string name, string fullname = null)
        {
            Assembly loaded = AppDomain.CurrentDomain.ReflectionOnlyGetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
            if (loaded != null) return loaded;
            string file = Folders.SelectMany(d => new[] { Path.Combine(d, name + ".dll"), Path.Combine(d, name + ".exe") }).FirstOrDefault(File.Exists);
            loaded = file != null ? Assembly.ReflectionOnlyLoadFrom(file) : Assembly.ReflectionOnlyLoad(fullname ?? name);
            if (file != null && file.StartsWith(Bin))
                foreach (AssemblyName reference in loaded.GetReferencedAssemblies())
                    Load(reference.Name, reference.FullName);
            return loaded;
        }

        static bool Has(Type type, string member)
        {
            return type.GetMember(member, MemberTypes.Property, BindingFlags.Public | BindingFlags.Instance).Length > 0;
        }

        // Each sei: element of every snippet, as (icon type, member set, bound in a property element).
        static IEnumerable<Tuple<string, string, bool>> SnippetMembers()
        {
            foreach (XamlCreator.ObjType type in Enum.GetValues(typeof(XamlCreator.ObjType)).Cast<XamlCreator.ObjType>().Distinct())
                foreach (string xaml in new[] { XamlCreator.GetXaml(type), XamlCreator.GetParametrizedXaml(type, "d") }.Where(x => x != ""))
                {
                    XElement root = XElement.Parse("<p xmlns:sei=\"" + Sei + "\" xmlns:ser=\"r\">" + Regex.Replace(xaml, "<DEFIMG>.*?</DEFIMG>", "\"\"") + "</p>");
                    foreach (XElement e in root.Descendants().Where(x => x.Name.NamespaceName == Sei))
                    {
                        string[] parts = e.Name.LocalName.Split('.');
                        if (parts.Length == 2)
                            yield return Tuple.Create(parts[0], parts[1], true);
                        else
                            foreach (XAttribute a in e.Attributes())
                                yield return Tuple.Create(parts[0], a.Name.LocalName, false);
                    }
                }
        }

        // PropertyEditor.FillPropertyLayout's rows as (type tested with "m_source is", property name): the
        // name is the string after a DesignerIconResources label; an "is" test after named rows starts a new group.
        static IEnumerable<Tuple<Type, string>> EditorRows()
        {
            MethodInfo fill = Load("SelriVo.Designer").GetType("SelriVo.Designer.PropertyEditor").GetMethod("FillPropertyLayout");
            Module module = fill.Module;
            byte[] il = fill.GetMethodBody().GetILAsByteArray();
            List<Type> group = new List<Type>();
            bool named = false;
            OpCode last = OpCodes.Nop;
            int lastoperand = 0;
            for (int i = 0; i < il.Length; )
            {
                short value = il[i++];
                if (value == 0xFE) value = (short)(0xFE00 | il[i++]);
                OpCode code = Codes[value];
                int operand = 0, size = code.OperandType == OperandType.InlineNone ? 0
                    : code.OperandType == OperandType.ShortInlineBrTarget || code.OperandType == OperandType.ShortInlineI || code.OperandType == OperandType.ShortInlineVar ? 1
                    : code.OperandType == OperandType.InlineVar ? 2 : code.OperandType == OperandType.InlineI8 || code.OperandType == OperandType.InlineR ? 8
                    : code.OperandType == OperandType.InlineSwitch ? 4 + 4 * BitConverter.ToInt32(il, i) : 4;
                if (size == 4) operand = BitConverter.ToInt32(il, i);
                i += size;
                if (code == OpCodes.Isinst && last == OpCodes.Ldfld && module.ResolveField(lastoperand).Name == "m_source")
                {
                    if (named) group = new List<Type>();
                    named = false;
                    group.Add(module.ResolveType(operand));
                }
                else if (code == OpCodes.Ldstr && last == OpCodes.Call && module.ResolveMethod(lastoperand).DeclaringType.Name == "DesignerIconResources")
                {
                    string name = module.ResolveString(operand);
                    named = true;
                    if (!name.Contains(".")) // attached ("Canvas.Left")
                        foreach (Type type in group)
                            yield return Tuple.Create(type, name);
                }
                last = code;
                lastoperand = operand;
            }
        }

        [Fact]
        public void EveryMemberTheDesignerSetsOnAnIconResolves()
        {
            Assembly icons = Load("SelriVo.Icons");
            List<string> missing = new List<string>();
            foreach (var m in SnippetMembers().Distinct())
            {
                Type type = icons.GetType("SelriVo.Icons." + m.Item1);
                if (type == null || !Has(type, m.Item2)) missing.Add("XamlCreator " + m.Item1 + "." + m.Item2);
            }
            List<Tuple<Type, string>> rows = EditorRows().Distinct().ToList();
            Assert.Contains(rows, r => r.Item1.Name == "Light" && r.Item2 == "LedColor");
            missing.AddRange(rows.Where(r => !Has(r.Item1, r.Item2)).Select(r => "PropertyEditor " + r.Item1.Name + "." + r.Item2));
            Assert.True(missing.Count == 0, string.Join(", ", missing));
        }

        // The engine finds a page's tag bindings through the DependencyProperty fields the icon's own type
        // declares (UIEngine.GetSynopticItemEntities, GetFields without base types): one inherited from
        // another icon is never read, so its value never arrives.
        [Fact]
        public void PropertiesTheSnippetsBindAreDeclaredOnTheIconTypeItself()
        {
            Assembly icons = Load("SelriVo.Icons");
            List<string> unread = SnippetMembers().Where(m => m.Item3).Distinct()
                .Where(m => icons.GetType("SelriVo.Icons." + m.Item1).GetField(m.Item2 + "Property", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic) == null)
                .Select(m => m.Item1 + "." + m.Item2).ToList();
            Assert.True(unread.Count == 0, string.Join(", ", unread));
        }
    }
}
