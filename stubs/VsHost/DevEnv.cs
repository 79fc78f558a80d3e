// Stand-in for Visual Studio (devenv), which can't be had here. It opens a solution, whose .sln
// project entries and .vcproj files become objects behind the served EnvDTE and VCProjectEngine
// interfaces (one RealProxy maps their property gets and sets onto the XML and handles the few
// methods that are called), loads an add-in from its .AddIn file and runs its command, or runs a
// macro. Text written to the command window goes to standard output, that of an output pane too,
// after the pane's name in brackets.
//
// Leaving it closes the solution, saving what changed.
//
//   VsHost.exe SOLUTION.sln [--select NAME,...] [--command-window]
//              (--addin FILE.AddIn --command PROGID.NAME | --macro ASSEMBLY.dll SUB)
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Text.RegularExpressions;
using System.Xml;
using EnvDTE;
using Extensibility;
using Microsoft.VisualStudio.VCProjectEngine;

namespace VsHost
{
    /// One object behind an interface: every call reaches the handler by its method name.
    public class Dispatch : RealProxy
    {
        private readonly Func<string, object[], object> m_handler;

        public Dispatch(Type type, Func<string, object[], object> handler) : base(type)
        {
            m_handler = handler;
        }

        public static T Make<T>(Func<string, object[], object> handler)
        {
            return (T)new Dispatch(typeof(T), handler).GetTransparentProxy();
        }

        public override IMessage Invoke(IMessage msg)
        {
            IMethodCallMessage call = (IMethodCallMessage)msg;
            Type returns = ((MethodInfo)call.MethodBase).ReturnType;
            object[] args = call.Args;
            try
            {
                object result = m_handler(call.MethodName, args);
                if (result == null && call.MethodName.StartsWith("get_") && returns == typeof(string))
                    result = "";
                else if (result is string && returns != typeof(string) && returns != typeof(object))
                    result = FromXml((string)result, returns);
                return new ReturnMessage(result, args, args.Length, call.LogicalCallContext, call);
            }
            catch (Exception e)
            {
                return new ReturnMessage(e is TargetInvocationException ? e.InnerException : e, call);
            }
        }

        private static object FromXml(string value, Type type)
        {
            if (type == typeof(bool))
                return string.Equals(value, "true", StringComparison.OrdinalIgnoreCase);
            if (type.IsEnum)
                return Enum.ToObject(type, value == "" ? 0 : int.Parse(value));
            return Convert.ChangeType(value, type);
        }

        public static string ToXml(object value)
        {
            if (value is bool)
                return (bool)value ? "TRUE" : "FALSE";
            return value is Enum ? Convert.ToInt32(value).ToString() : Convert.ToString(value);
        }

        /// A property get or set on an XML element's attribute of the same name, or null.
        public static Func<string, object[], object> Attributes(XmlElement element, Action changed)
        {
            return (name, args) =>
            {
                if (name.StartsWith("get_"))
                    return element.HasAttribute(name.Substring(4)) ? element.GetAttribute(name.Substring(4)) : null;
                if (!name.StartsWith("set_"))
                    throw new NotImplementedException(name);
                element.SetAttribute(name.Substring(4), ToXml(args[0]));
                changed();
                return null;
            };
        }
    }

    /// A collection for COM's Item (1-based or by name), Count and enumeration. Enumeration walks
    /// the live collection by position, as COM's does: an item removed or added meanwhile shifts
    /// what comes next.
    public static class Collection
    {
        private static IEnumerator Walk(Func<IList> items)
        {
            for (int i = 0; i < items().Count; i++)
                yield return items()[i];
        }

        public static T Make<T>(Func<IList> items, Func<object, string> nameOf, Func<string, object[], object> more = null)
        {
            return Dispatch.Make<T>((name, args) =>
            {
                IList list = items();
                switch (name)
                {
                    case "get_Count": return list.Count;
                    case "GetEnumerator": return Walk(items);
                    case "Item":
                        // A name that matches nothing gives null here, while Visual Studio's
                        // collections throw ArgumentException for it, as this code does for a bad
                        // index.
                        if (args[0] is string)
                            return list.Cast<object>().FirstOrDefault(o => string.Equals(nameOf(o), (string)args[0], StringComparison.OrdinalIgnoreCase));
                        int index = Convert.ToInt32(args[0]);
                        if (index < 1 || index > list.Count)
                            throw new ArgumentException("No item " + index);
                        return list[index - 1];
                }
                if (more != null)
                    return more(name, args);
                throw new NotImplementedException(name);
            });
        }
    }

    public class DevEnv
    {
        public const string OutputWindowKind = "{34E76E81-EE4A-11D0-AE2E-00A0C90FFFC3}";
        public const string CommandWindowKind = "{28836128-FC2C-11D2-A433-00C04F72D18A}";
        private const string VcProjectType = "{8BC9CEB8-8B4A-11D0-8D11-00A0C91BC942}";

        private class Entry
        {
            public string Type, Name, Path, Guid, Line;
            public XmlDocument Document;
            public bool Changed;
            public Project Project;
        }

        public readonly _DTE DTE;
        private string m_solution = "", m_text = "";
        private bool m_solutionChanged;
        private List<Entry> m_projects = new List<Entry>(), m_opened = new List<Entry>();
        private readonly List<string> m_selected = new List<string>();
        private readonly Dictionary<string, IDTCommandTarget> m_commands = new Dictionary<string, IDTCommandTarget>();
        private readonly Window m_outputWindow, m_commandWindow, m_otherWindow;
        private readonly List<OutputWindowPane> m_panes = new List<OutputWindowPane>();
        public Window ActiveWindow;

        public DevEnv()
        {
            CommandWindow command = Dispatch.Make<CommandWindow>((name, args) =>
            {
                if (name != "OutputString") throw new NotImplementedException(name);
                Console.Write(args[0]);
                return null;
            });
            OutputWindowPanes panes = Collection.Make<OutputWindowPanes>(() => m_panes, o => ((OutputWindowPane)o).Name, (name, args) =>
            {
                if (name != "Add") throw new NotImplementedException(name);
                m_panes.Add(NewPane((string)args[0]));
                return m_panes[m_panes.Count - 1];
            });
            OutputWindow output = Dispatch.Make<OutputWindow>((name, args) =>
            {
                if (name == "get_OutputWindowPanes") return panes;
                throw new NotImplementedException(name);
            });
            m_outputWindow = NewWindow(OutputWindowKind, output);
            m_commandWindow = NewWindow(CommandWindowKind, command);
            m_otherWindow = NewWindow("{3AE79031-E1BC-11D0-8F78-00A0C9110057}", null);
            ActiveWindow = m_otherWindow;

            Solution solution = Dispatch.Make<Solution>(SolutionCall);
            Windows windows = Collection.Make<Windows>(() => new[] { m_outputWindow, m_commandWindow, m_otherWindow },
                o => ((Window)o).ObjectKind);
            Commands commands = Dispatch.Make<Commands>(CommandsCall);
            DTE = Dispatch.Make<_DTE>((name, args) =>
            {
                switch (name)
                {
                    case "get_Solution": return solution;
                    case "get_Windows": return windows;
                    case "get_ActiveWindow": return ActiveWindow;
                    case "get_Commands": return commands;
                    case "get_ActiveSolutionProjects":
                        return m_projects.Where(p => m_selected.Contains(p.Name, StringComparer.OrdinalIgnoreCase)).Select(p => (object)p.Project).ToArray();
                    case "ExecuteCommand": ExecuteCommand((string)args[0], (string)args[1]); return null;
                }
                throw new NotImplementedException(name);
            });
        }

        private Window NewWindow(string kind, object inside)
        {
            return Dispatch.Make<Window>((name, args) =>
            {
                if (name == "get_ObjectKind") return kind;
                if (name == "get_Object") return inside;
                // Setting Visible is accepted and ignored, where Visual Studio shows or hides the
                // window.
                if (name == "set_Visible") return null;
                throw new NotImplementedException(name);
            });
        }

        private OutputWindowPane NewPane(string paneName)
        {
            return Dispatch.Make<OutputWindowPane>((name, args) =>
            {
                switch (name)
                {
                    case "get_Name": return paneName;
                    case "Activate": return null;
                    case "OutputString": Console.Write("[" + paneName + "] " + args[0]); return null;
                }
                throw new NotImplementedException(name);
            });
        }

        public void Select(params string[] names)
        {
            m_selected.Clear();
            m_selected.AddRange(names);
        }

        public void UseCommandWindow()
        {
            ActiveWindow = m_commandWindow;
        }

        // ---- the solution ----

        public void Open(string path)
        {
            // Opening replaces the current solution's state without saving it, whereas Visual
            // Studio first closes the open solution and asks about unsaved changes.
            m_solution = Path.GetFullPath(path);
            m_text = File.ReadAllText(m_solution);
            m_projects = new List<Entry>();
            m_opened = new List<Entry>();
            Regex entry = new Regex("^Project\\(\"(?<type>[^\"]*)\"\\)\\s*=\\s*\"(?<name>[^\"]*)\",\\s*\"(?<path>[^\"]*)\",\\s*\"(?<guid>[^\"]*)\"");
            foreach (string line in m_text.Split('\n'))
            {
                Match m = entry.Match(line);
                if (m.Success)
                    Add(m.Groups["type"].Value, m.Groups["name"].Value, m.Groups["path"].Value, m.Groups["guid"].Value).Line = line.TrimEnd('\r');
            }
        }

        private Entry Add(string type, string name, string relative, string guid)
        {
            Entry e = new Entry { Type = type, Name = name, Path = relative.Replace('\\', '/'), Guid = guid };
            string full = FullPath(e);
            if (full.EndsWith(".vcproj", StringComparison.OrdinalIgnoreCase) && File.Exists(full))
            {
                e.Document = new XmlDocument();
                e.Document.Load(full);
            }
            e.Project = NewProject(e);
            m_projects.Add(e);
            m_opened.Add(e);
            return e;
        }

        private string FullPath(Entry e)
        {
            return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(m_solution), e.Path));
        }

        private object SolutionCall(string name, object[] args)
        {
            switch (name)
            {
                case "get_FullName": return m_solution;
                case "get_Projects":
                    return Collection.Make<Projects>(() => m_projects.Select(p => p.Project).ToList(), o => ((Project)o).Name);
                case "Remove":
                    m_solutionChanged = true;
                    m_projects.RemoveAll(p => p.Project == args[0]);
                    return null;
                case "AddFromFile":
                    string path = Path.GetFullPath((string)args[0]);
                    string relative = MakeRelative(path);
                    m_solutionChanged = true;
                    Match guid = Regex.Match(File.ReadAllText(path), "\\{[0-9A-Fa-f-]{36}\\}");
                    // The first GUID-shaped text anywhere in the project file becomes the
                    // project's GUID, or else a new one is made, where Visual Studio uses the
                    // project's ProjectGUID attribute.
                    return Add(VcProjectType, Path.GetFileNameWithoutExtension(path), relative,
                        guid.Success ? guid.Value : "{" + System.Guid.NewGuid().ToString().ToUpper() + "}").Project;
            }
            throw new NotImplementedException(name);
        }

        private string MakeRelative(string path)
        {
            Uri from = new Uri(Path.GetDirectoryName(m_solution) + Path.DirectorySeparatorChar);
            return Uri.UnescapeDataString(from.MakeRelativeUri(new Uri(path)).ToString()).Replace('/', '\\');
        }

        private void Save()
        {
            // A project removed from the solution is not saved: its unsaved changes are lost.
            foreach (Entry e in m_projects.Where(p => p.Changed))
                e.Document.Save(FullPath(e));
            if (!m_solutionChanged)
                return;
            m_solutionChanged = false;
            // Only the entries of removed and added projects change; the rest stays as it was read.
            string newline = m_text.Contains("\r\n") ? "\r\n" : "\n";
            List<string> lines = new List<string>();
            bool removed = false;
            foreach (string line in m_text.Split(new[] { newline }, StringSplitOptions.None))
            {
                removed |= m_opened.Any(p => p.Line == line && !m_projects.Contains(p));
                if (!removed)
                    lines.Add(line);
                else if (line.Trim() == "EndProject")
                    removed = false;
            }
            int at = lines.FindIndex(l => l.Trim() == "Global");
            if (at < 0)
                at = lines.Count;
            foreach (Entry e in m_projects.Where(p => p.Line == null))
            {
                lines.Insert(at++, "Project(\"" + e.Type + "\") = \"" + e.Name + "\", \"" + e.Path.Replace('/', '\\') + "\", \"" + e.Guid + "\"");
                lines.Insert(at++, "EndProject");
            }
            File.WriteAllText(m_solution, string.Join(newline, lines));
        }

        // ---- projects ----

        private Project NewProject(Entry e)
        {
            VCProject vc = e.Document == null ? null : NewVCProject(e);
            return Dispatch.Make<Project>((name, args) =>
            {
                if (!m_projects.Contains(e))
                    throw new InvalidOperationException("The project has been removed from the solution.");
                switch (name)
                {
                    case "get_Name": return e.Name;
                    case "get_UniqueName": return e.Path.Replace('/', '\\');
                    case "get_FullName": return FullPath(e);
                    case "get_Object": return vc;
                }
                throw new NotImplementedException(name);
            });
        }

        private VCProject NewVCProject(Entry e)
        {
            XmlElement root = e.Document.DocumentElement;
            Action changed = () => e.Changed = true;
            Func<string, object[], object> attributes = Dispatch.Attributes(root, changed);
            XmlElement files = root["Files"] ?? (XmlElement)root.AppendChild(e.Document.CreateElement("Files"));
            Func<IList> fileList = () => files.GetElementsByTagName("File").Cast<XmlElement>().Select(f => NewFile(f)).ToList();
            object filesCollection = Collection.Make<IVCCollection>(fileList, o => ((VCFile)o).Name);
            object configurations = Collection.Make<IVCCollection>(
                () => root.GetElementsByTagName("Configuration").Cast<XmlElement>().Select(c => NewConfiguration(c, changed)).ToList(),
                o => ((VCConfiguration)o).Name);
            return Dispatch.Make<VCProject>((name, args) =>
            {
                switch (name)
                {
                    case "get_ProjectFile": return FullPath(e);
                    case "get_Configurations": return configurations;
                    case "get_Files": return filesCollection;
                    case "Save": e.Document.Save(FullPath(e)); e.Changed = false; return null;
                    case "AddFile":
                        XmlElement file = e.Document.CreateElement("File");
                        // Only the file name is kept, as .\NAME, whatever folder the added file is
                        // in, while Visual Studio stores its path relative to the project file.
                        file.SetAttribute("RelativePath", ".\\" + Path.GetFileName((string)args[0]));
                        files.AppendChild(file);
                        changed();
                        return NewFile(file);
                    case "RemoveFile":
                        // Matching is by file name alone, so the first file of that name in any
                        // folder is removed, unlike Visual Studio, which removes the given file
                        // itself.
                        XmlElement gone = files.GetElementsByTagName("File").Cast<XmlElement>()
                            .FirstOrDefault(f => Path.GetFileName(f.GetAttribute("RelativePath").Replace('\\', '/')) == ((VCFile)args[0]).Name);
                        if (gone != null) { gone.ParentNode.RemoveChild(gone); changed(); }
                        return null;
                }
                return attributes(name, args);
            });
        }

        private VCFile NewFile(XmlElement file)
        {
            string relative = file.GetAttribute("RelativePath").Replace('\\', '/');
            return Dispatch.Make<VCFile>((name, args) =>
                name == "get_Name" ? Path.GetFileName(relative) : throw new NotImplementedException(name));
        }

        private VCConfiguration NewConfiguration(XmlElement configuration, Action changed)
        {
            Func<string, object[], object> attributes = Dispatch.Attributes(configuration, changed);
            // Tools other than the linker and the compiler appear as null items here, while
            // VCProjectEngine gives an object for every tool.
            object tools = Collection.Make<IVCCollection>(() => configuration.GetElementsByTagName("Tool").Cast<XmlElement>()
                .Select(t => t.GetAttribute("Name") == "VCLinkerTool" ? (object)Dispatch.Make<VCLinkerTool>(Dispatch.Attributes(t, changed))
                           : t.GetAttribute("Name") == "VCCLCompilerTool" ? Dispatch.Make<VCCLCompilerTool>(Dispatch.Attributes(t, changed))
                           : null).ToList(),
                o => o is VCLinkerTool ? "VCLinkerTool" : o is VCCLCompilerTool ? "VCCLCompilerTool" : null);
            return Dispatch.Make<VCConfiguration>((name, args) =>
            {
                switch (name)
                {
                    case "get_Tools": return tools;
                    // ConfigurationName reads the Name attribute, the full name with its platform
                    // such as Debug|Win32, where VCProjectEngine gives only the part before the
                    // bar.
                    case "get_ConfigurationName": return attributes("get_Name", args);
                    case "set_ConfigurationName": return attributes("set_Name", args);
                }
                return attributes(name, args);
            });
        }

        // ---- commands, add-ins and macros ----

        private object CommandsCall(string name, object[] args)
        {
            if (name != "AddNamedCommand")
                throw new NotImplementedException(name);
            string full = ((AddIn)args[0]).ProgID + "." + args[1];
            // A command of the same name is replaced and null is returned, where Visual Studio
            // throws for a name that exists and returns the new Command.
            m_commands[full] = (IDTCommandTarget)((AddIn)args[0]).Object;
            return null;
        }

        public void ExecuteCommand(string name, string arguments)
        {
            switch (name)
            {
                case "File.CloseSolution":
                    // The solution and the changed projects are saved without asking, while Visual
                    // Studio prompts about unsaved changes when it closes a solution.
                    Save();
                    m_solution = "";
                    m_projects = new List<Entry>();
                    m_opened = new List<Entry>();
                    return;
                case "File.OpenProject":
                    Open(arguments.Trim().Trim('"'));
                    return;
            }
            IDTCommandTarget target;
            if (!m_commands.TryGetValue(name, out target))
                throw new ArgumentException("Command \"" + name + "\" is not available.");
            vsCommandStatus status = vsCommandStatus.vsCommandStatusUnsupported;
            object text = null, varIn = arguments, varOut = null;
            bool handled = false;
            target.QueryStatus(name, vsCommandStatusTextWanted.vsCommandStatusTextWantedNone, ref status, ref text);
            if ((status & vsCommandStatus.vsCommandStatusEnabled) == 0)
                throw new InvalidOperationException("Command \"" + name + "\" is not enabled.");
            target.Exec(name, vsCommandExecOption.vsCommandExecOptionDoDefault, ref varIn, ref varOut, ref handled);
        }

        /// Loads an add-in as Visual Studio does: the class that its .AddIn file names is created and
        /// connected, first for its UI setup, then at startup.
        public object LoadAddIn(string addInFile)
        {
            XmlDocument registration = new XmlDocument();
            registration.Load(addInFile);
            string assembly = registration.GetElementsByTagName("Assembly")[0].InnerText.Trim();
            string className = registration.GetElementsByTagName("FullClassName")[0].InnerText.Trim();
            Assembly code = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(addInFile)), assembly));
            object addIn = Activator.CreateInstance(code.GetType(className, true));
            AddIn instance = Dispatch.Make<AddIn>((name, args) =>
            {
                switch (name)
                {
                    case "get_ProgID": return className;
                    case "get_Object": return addIn;
                }
                throw new NotImplementedException(name);
            });
            // Both the UISetup and the Startup connections happen on every load, whereas Visual
            // Studio connects with UISetup only on the first run after an add-in is installed.
            // OnStartupComplete and OnDisconnection are never called here.
            Array custom = new object[0];
            ((IDTExtensibility2)addIn).OnConnection(DTE, ext_ConnectMode.ext_cm_UISetup, instance, ref custom);
            ((IDTExtensibility2)addIn).OnConnection(DTE, ext_ConnectMode.ext_cm_Startup, instance, ref custom);
            return addIn;
        }

        /// Runs a macro as the macro host does: the module's _ApplicationObjects.DTE is set, then the Sub
        /// is called.
        public void RunMacro(string assemblyFile, string sub)
        {
            Assembly code = Assembly.LoadFrom(assemblyFile);
            Type objects = code.GetTypes().First(t => t.Name == "_ApplicationObjects");
            objects.GetField("DTE").SetValue(null, DTE);
            MethodInfo macro = code.GetTypes().Select(t => t.GetMethod(sub, BindingFlags.Public | BindingFlags.Static, null, Type.EmptyTypes, null))
                .First(m => m != null);
            macro.Invoke(null, null);
        }

        public static int Main(string[] args)
        {
            DevEnv host = new DevEnv();
            try
            {
                if (args.Length > 0 && args[0] != "-")
                    host.Open(args[0]);
                for (int i = 1; i < args.Length; i++)
                {
                    switch (args[i])
                    {
                        case "--select": host.Select(args[++i].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)); break;
                        case "--command-window": host.UseCommandWindow(); break;
                        case "--addin": host.LoadAddIn(args[++i]); break;
                        case "--command": host.ExecuteCommand(args[++i], ""); break;
                        case "--macro": host.RunMacro(args[i + 1], args[i + 2]); i += 2; break;
                        default: throw new ArgumentException("Unknown option " + args[i]);
                    }
                }
                if (host.m_solution != "")
                    host.ExecuteCommand("File.CloseSolution", "");
                return 0;
            }
            catch (Exception e)
            {
                Console.Error.WriteLine((e is TargetInvocationException ? e.InnerException : e).Message);
                return 1;
            }
        }
    }
}
