// Stand-in for the native reporting engine (the engine DLLs and the Win32 calls that NativeMethods bound by DllImport).
// Plain managed code, no DllImport. It keeps jobs with their options, defined fields, variables, tables and relations,
// a DOM tree per project (objects, sub-objects, properties), saves and opens project files in a plain text format of
// its own, and runs a print loop that records every printed record and writes the export target (or a preview file)
// as plain text; with the host's data source (ILlDataProvider) it prints the project's tables and sub-tables through it. Beside that: expressions over fields and variables, preview files (storage), RTF objects, repository
// items handed to the host's repository, designer objects of the host drawn where a project holds them, and a designer
// session without a window (it edits the host's designer objects that the project holds and inserts new ones). A preview
// in the host's preview control or the preview window follows the project's drilldown links (asks the host for drilldown jobs). It answers "unlicensed" where the code asks about a licence (option 184 stays 0).
// Every other engine call is listed in NativeMethods.Calls.cs and answers LL_ERR_BAD_DLLS.
namespace evrilix.Reporting
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Runtime.InteropServices;
    using System.Text;

    internal static partial class NativeMethods
    {
        internal const int Unavailable = (int)LlError.LL_ERR_BAD_DLLS;

        /// <summary>One DOM node: its type, properties, named child objects and indexed sub-objects.</summary>
        internal sealed class Node
        {
            public string Type = "";
            public readonly Dictionary<string, string> Props = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            public readonly Dictionary<string, Node> Objects = new Dictionary<string, Node>(StringComparer.OrdinalIgnoreCase);
            public readonly List<Node> Subs = new List<Node>();
        }

        /// <summary>One engine job.</summary>
        internal sealed class Job
        {
            public readonly Dictionary<int, IntPtr> Options = new Dictionary<int, IntPtr>();
            public readonly Dictionary<string, string> Strings = new Dictionary<string, string>();
            public readonly Dictionary<string, KeyValuePair<string, int>> Fields = new Dictionary<string, KeyValuePair<string, int>>();
            public readonly Dictionary<string, KeyValuePair<string, int>> Variables = new Dictionary<string, KeyValuePair<string, int>>();
            public readonly Dictionary<string, KeyValuePair<string, int>> ChartFields = new Dictionary<string, KeyValuePair<string, int>>();
            public readonly List<string> Tables = new List<string>();
            public readonly Dictionary<string, string[]> Relations = new Dictionary<string, string[]>();   // relation → child table, parent table
            public Node Project;
            public string ProjectFile;
            public bool Printing;
            public int Page, Mode;
            public string UsedText;
            public readonly List<string> Printed = new List<string>();
            public LlCallbackHandler Callback;
            public IntPtr PreviewControl;
            public readonly Dictionary<string, IDesignerObject> Extensions = new Dictionary<string, IDesignerObject>();
            public readonly List<string> Prohibited = new List<string>();
            public int ProjectType;
            public DataProviders.ILlDataProvider DataProvider;   // the host's data source for the next print (LlOption.DataProvider)
            public readonly List<string> PrintPath = new List<string>();   // the tables being printed, outermost first
            public List<string> RowNames;   // the names defined for the row being printed
        }

        private static readonly object Sync = new object();
        private static readonly Dictionary<int, Job> Jobs = new Dictionary<int, Job>();
        private static readonly Dictionary<IntPtr, Node> Handles = new Dictionary<IntPtr, Node>();
        private static readonly Dictionary<Node, IntPtr> HandleOf = new Dictionary<Node, IntPtr>();
        private static readonly Dictionary<IntPtr, int> HGlobalSizes = new Dictionary<IntPtr, int>();
        private static int _nextJob = 1;
        private static long _nextHandle = 0x1000;

        /// <summary>The records printed by a job (for the export and for callers that look at the print).</summary>
        internal static IList<string> PrintedRecords(int hJob) { lock (Sync) return Jobs.TryGetValue(hJob, out var j) ? j.Printed.ToList() : new List<string>(); }

        private static int With(int hJob, Func<Job, int> f)
        {
            lock (Sync)
            {
                return Jobs.TryGetValue(hJob, out var job) ? f(job) : (int)LlError.LL_ERR_BAD_JOBHANDLE;
            }
        }

        private static IntPtr HandleFor(Node n)
        {
            if (!HandleOf.TryGetValue(n, out var h)) { h = new IntPtr(++_nextHandle); HandleOf[n] = h; Handles[h] = n; }
            return h;
        }

        private static int WithNode(IntPtr h, Func<Node, int> f)
        {
            lock (Sync) return Handles.TryGetValue(h, out var n) ? f(n) : (int)LlError.LL_ERR_PARAMETER;
        }

        /// <summary>Copies a string into a caller's buffer; answers the needed size when the buffer is missing or too small.</summary>
        private static int ToBuffer(string s, StringBuilder sb, int len)
        {
            s = s ?? "";
            if (sb == null || len <= s.Length) return sb == null ? s.Length + 1 : (int)LlError.LL_ERR_BUFFERTOOSMALL;
            sb.Clear().Append(s);
            return 0;
        }

        // ---- jobs and options ----
        internal static int LlJobOpen64(int language) { lock (Sync) { Jobs[_nextJob] = new Job(); return _nextJob++; } }
        internal static int LlJobOpenLCID64(int lcid) => LlJobOpen64(lcid);
        internal static int LlJobOpenCopyEx64(int hJob, int flags) => With(hJob, src =>
        {
            int id = LlJobOpen64(0);
            foreach (var o in src.Options) Jobs[id].Options[o.Key] = o.Value;
            foreach (var o in src.Strings) Jobs[id].Strings[o.Key] = o.Value;
            return id;
        });
        internal static int LlJobClose64(int hJob) { lock (Sync) return Jobs.Remove(hJob) ? 0 : (int)LlError.LL_ERR_BAD_JOBHANDLE; }
        internal static int LlSetOption64(int hJob, int option, IntPtr value) => With(hJob, j =>
        {
            if (option == (int)LlOption.DataProvider) { j.DataProvider = value == IntPtr.Zero ? null : (DataProviders.ILlDataProvider)Marshal.GetObjectForIUnknown(value); return 0; }
            if (option != (int)LlOption.DesignerObject) { j.Options[option] = value; return 0; }
            var extension = (IDesignerObject)Marshal.GetObjectForIUnknown(value);   // a designer object of the host (LLX)
            extension.SetLLJob(hJob, 0);
            extension.GetName(out var name);
            j.Extensions[name] = extension;
            return 0;
        });
        internal static IntPtr LlGetOption64(int hJob, int option)
        {
            lock (Sync) return Jobs.TryGetValue(hJob, out var j) && j.Options.TryGetValue(option, out var v) ? v : IntPtr.Zero;
        }
        internal static int LlSetOptionString64(int hJob, int option, string value) => With(hJob, j => { j.Strings["O" + option] = value; return 0; });
        internal static int LlGetOptionString64(int hJob, int option, StringBuilder sb, int len) =>
            With(hJob, j => ToBuffer(j.Strings.TryGetValue("O" + option, out var v) ? v : "", sb, len));
        internal static int LlPrintSetOption64(int hJob, int option, int value) => LlSetOption64(hJob, 100000 + option, new IntPtr(value));
        internal static int LlPrintGetOption64(int hJob, int option) => (int)LlGetOption64(hJob, 100000 + option);
        internal static int LlPrintSetOptionString64(int hJob, int option, string value) => With(hJob, j => { j.Strings["P" + option] = value; return 0; });
        internal static int LlPrintGetOptionString64(int hJob, int option, StringBuilder sb, int len) =>
            With(hJob, j => ToBuffer(j.Strings.TryGetValue("P" + option, out var v) ? v : "", sb, len));
        internal static int LlXSetParameter64(int hJob, int type, string ext, string name, string value) => With(hJob, j => { j.Strings["X" + ext + "|" + name] = value; return 0; });
        internal static int LlXGetParameter64(int hJob, int type, string ext, string name, StringBuilder sb, int len) =>
            With(hJob, j => ToBuffer(j.Strings.TryGetValue("X" + ext + "|" + name, out var v) ? v : "", sb, len));
        internal static int LlSetNotificationCallback64(int hJob, LlCallbackHandler cb) => With(hJob, j => { j.Callback = cb; return 0; });
        internal static int LlGetVersion64(int cmd) => cmd == (int)LlVersion.Major ? 28 : 0;
        internal static int LlGetDebugSinkProxyCategory64(LogCategory category, IntPtr p, out object sink) { sink = null; return 0; }   // no engine debug sink
        internal static int LlGetErrortext64(int error, StringBuilder sb, int len) => ToBuffer(((LlError)error).ToString(), sb, len);

        // ---- data definition ----
        private static int Define(int hJob, bool field, string name, string contents, int type) => With(hJob, j =>
        {
            if (string.IsNullOrEmpty(name)) return (int)LlError.LL_ERR_PARAMETER;
            (field ? j.Fields : j.Variables)[name] = new KeyValuePair<string, int>(contents ?? "", type);
            if (j.RowNames != null && !j.RowNames.Contains(name)) j.RowNames.Add(name);
            return 0;
        });
        internal static int LlDefineFieldStart64(int hJob) => With(hJob, j => { j.Fields.Clear(); return 0; });
        internal static int LlDefineVariableStart64(int hJob) => With(hJob, j => { j.Variables.Clear(); return 0; });
        internal static int LlDefineChartFieldStart64(int hJob) => With(hJob, j => { j.ChartFields.Clear(); return 0; });
        internal static int LlDefineChartFieldExt64(int hJob, string name, string contents, int type, int p) => With(hJob, j =>
        {
            if (string.IsNullOrEmpty(name)) return (int)LlError.LL_ERR_PARAMETER;
            j.ChartFields[name] = new KeyValuePair<string, int>(contents ?? "", type); return 0;
        });
        internal static int LlGetChartFieldContents64(int hJob, string name, StringBuilder sb, int len) =>
            With(hJob, j => j.ChartFields.TryGetValue(name, out var v) ? ToBuffer(v.Key, sb, len) : (int)LlError.LL_ERR_UNKNOWNFIELD);
        internal static int LlDefineField64(int hJob, string name, string contents) => Define(hJob, true, name, contents, 1);
        internal static int LlDefineFieldExt64(int hJob, string name, string contents, int type, IntPtr p) => Define(hJob, true, name, contents, type);
        internal static int LlDefineFieldExtHandle64(int hJob, string name, IntPtr h, int type, IntPtr p) => Define(hJob, true, name, h.ToString(), type);
        internal static int LlDefineVariable64(int hJob, string name, string contents) => Define(hJob, false, name, contents, 1);
        internal static int LlDefineVariableExt64(int hJob, string name, string contents, int type, IntPtr p) => Define(hJob, false, name, contents, type);
        internal static int LlDefineVariableExtHandle64(int hJob, string name, IntPtr h, int type, IntPtr p) => Define(hJob, false, name, h.ToString(), type);
        internal static int LlDefineSumVariable64(int hJob, string name, string contents) => Define(hJob, false, name, contents, 1);
        private static int Contents(int hJob, bool field, string name, StringBuilder sb, int len) => With(hJob, j =>
            (field ? j.Fields : j.Variables).TryGetValue(name, out var v) ? ToBuffer(v.Key, sb, len) : (int)(field ? LlError.LL_ERR_UNKNOWNFIELD : LlError.LL_ERR_UNKNOWNVARIABLE));
        internal static int LlGetFieldContents64(int hJob, string name, StringBuilder sb, int len) => Contents(hJob, true, name, sb, len);
        internal static int LlGetVariableContents64(int hJob, string name, StringBuilder sb, int len) => Contents(hJob, false, name, sb, len);
        internal static int LlGetFieldType64(int hJob, string name) => With(hJob, j => j.Fields.TryGetValue(name, out var v) ? v.Value : (int)LlError.LL_ERR_UNKNOWNFIELD);
        internal static int LlGetVariableType64(int hJob, string name) => With(hJob, j => j.Variables.TryGetValue(name, out var v) ? v.Value : (int)LlError.LL_ERR_UNKNOWNVARIABLE);
        /// <summary>While a project is loaded for printing, a name is used when one of its property values names it; else every name is.</summary>
        private static int Used(int hJob, string name) => With(hJob, j =>
        {
            if (!j.Printing || j.Project == null) return 1;
            if (j.UsedText == null) j.UsedText = string.Join("\n", AllNodes(j.Project).SelectMany(n => n.Props.Values));
            return System.Text.RegularExpressions.Regex.IsMatch(j.UsedText, @"(?<![\w.@])" + System.Text.RegularExpressions.Regex.Escape(name ?? "") + @"(?![\w])") ? 1 : 0;
        });
        internal static int LlPrintIsFieldUsed64(int hJob, string name) => Used(hJob, name);
        internal static int LlPrintIsVariableUsed64(int hJob, string name) => Used(hJob, name);
        internal static int LlPrintIsChartFieldUsed64(int hJob, string name) => Used(hJob, name);
        internal static int LlDbAddTableEx64(int hJob, string table, string display, int options) => With(hJob, j =>
        {
            if (string.IsNullOrEmpty(table)) { j.Tables.Clear(); j.Relations.Clear(); } else if (!j.Tables.Contains(table)) j.Tables.Add(table);
            return 0;
        });
        internal static int LlDbAddTableRelationEx64(int hJob, string table, string parent, string relation, string display, string key, string parentKey) =>
            With(hJob, j => { j.Relations[relation] = new[] { table, parent }; return 0; });
        internal static int LlDbAddTableSortOrderEx64(int hJob, string table, string sortOrder, string display, string field) => With(hJob, j => 0);
        internal static int LlDbSetMasterTable64(int hJob, string table) => With(hJob, j => { j.Strings["MasterTable"] = table; return 0; });

        // ---- expressions: literals ("text", 1.5), fields and variables of the job, + - * / and parentheses ----
        private sealed class Expr { public int Job; public List<string> Tokens; }
        private static readonly Dictionary<IntPtr, Expr> Exprs = new Dictionary<IntPtr, Expr>();

        internal static IntPtr LlExprParse64(int hJob, string text, bool includeFields)
        {
            lock (Sync)
            {
                if (!Jobs.TryGetValue(hJob, out var j)) return IntPtr.Zero;
                var tokens = System.Text.RegularExpressions.Regex.Matches(text ?? "", @"""[^""]*""|\d+(\.\d+)?|[\w@.]+|[-+*/()]|\S")
                    .Cast<System.Text.RegularExpressions.Match>().Select(m => m.Value).ToList();
                var e = new Expr { Job = hJob, Tokens = tokens };
                string bad = tokens.FirstOrDefault(t => char.IsLetter(t[0]) && !(includeFields && j.Fields.ContainsKey(t)) && !j.Variables.ContainsKey(t));
                j.Strings["ExprError"] = bad != null ? "Unbekannter Bezeichner: " + bad : "";
                if (bad != null || tokens.Count == 0) return IntPtr.Zero;
                var h = new IntPtr(++_nextHandle); Exprs[h] = e; return h;
            }
        }
        internal static int LlExprError64(int hJob, StringBuilder sb, int len) => With(hJob, j => ToBuffer(j.Strings.TryGetValue("ExprError", out var v) ? v : "", sb, len));
        internal static int LlExprFree64(int hJob, IntPtr h) { lock (Sync) return Exprs.Remove(h) ? 0 : (int)LlError.LL_ERR_PARAMETER; }
        internal static bool LlExprIsConstant64(int hJob, IntPtr h) { lock (Sync) return Exprs.TryGetValue(h, out var e) && !e.Tokens.Any(t => char.IsLetter(t[0])); }
        internal static int LlExprGetUsedVarsExV64(int hJob, IntPtr h, ref object used, bool originalName)
        {
            object[] names = null;
            lock (Sync) { if (Exprs.TryGetValue(h, out var e)) names = e.Tokens.Where(t => char.IsLetter(t[0])).Cast<object>().ToArray(); }
            used = names; return names == null ? (int)LlError.LL_ERR_PARAMETER : 0;
        }
        internal static int LlExprType64(int hJob, IntPtr h) { object v = null; int rc = Evaluate(h, ref v); return rc < 0 ? rc : v is string ? (int)LlExprType.String : (int)LlExprType.Double; }
        internal static int LlExprEvaluate64(int hJob, IntPtr h, StringBuilder sb, int len)
        {
            object v = null; int rc = Evaluate(h, ref v);
            return rc < 0 ? rc : ToBuffer(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture), sb, len);
        }
        internal static int LlExprEvaluateVar64(int hJob, IntPtr h, ref object result, IntPtr p) => Evaluate(h, ref result);

        private static int Evaluate(IntPtr h, ref object value)
        {
            lock (Sync)
            {
                if (!Exprs.TryGetValue(h, out var e) || !Jobs.TryGetValue(e.Job, out var j)) return (int)LlError.LL_ERR_PARAMETER;
                int pos = 0;
                try { value = Sum(e.Tokens, ref pos, j); return pos == e.Tokens.Count ? 0 : (int)LlError.LL_ERR_EXPRESSION; }
                catch (FormatException) { return (int)LlError.LL_ERR_EXPRESSION; }
                catch (ArgumentOutOfRangeException) { return (int)LlError.LL_ERR_EXPRESSION; }
            }
        }
        private static object Sum(List<string> t, ref int pos, Job j)
        {
            object a = Product(t, ref pos, j);
            while (pos < t.Count && (t[pos] == "+" || t[pos] == "-"))
            {
                string op = t[pos++]; object b = Product(t, ref pos, j);
                a = op == "+" && (a is string || b is string) ? (object)(Convert.ToString(a, System.Globalization.CultureInfo.InvariantCulture) + Convert.ToString(b, System.Globalization.CultureInfo.InvariantCulture))
                    : op == "+" ? (double)a + (double)b : (double)a - (double)b;
            }
            return a;
        }
        private static object Product(List<string> t, ref int pos, Job j)
        {
            object a = Atom(t, ref pos, j);
            while (pos < t.Count && (t[pos] == "*" || t[pos] == "/")) { string op = t[pos++]; double b = (double)Atom(t, ref pos, j); a = op == "*" ? (double)a * b : (double)a / b; }
            return a;
        }
        private static object Atom(List<string> t, ref int pos, Job j)
        {
            string s = t[pos++];
            if (s == "(") { object v = Sum(t, ref pos, j); if (t[pos++] != ")") throw new FormatException(); return v; }
            if (s == "-") return -(double)Atom(t, ref pos, j);
            if (s[0] == '"') return s.Substring(1, s.Length - 2);
            if (char.IsDigit(s[0])) return double.Parse(s, System.Globalization.CultureInfo.InvariantCulture);
            var d = j.Fields.TryGetValue(s, out var f) ? f : j.Variables[s];
            bool numeric = ((LlFieldType)d.Value & (LlFieldType)0x0F000000) == LlFieldType.Numeric;   // Numeric*
            return numeric ? (object)double.Parse(d.Key, System.Globalization.CultureInfo.InvariantCulture) : d.Key;
        }

        // ---- projects and DOM ----
        internal static int LlProjectOpen64(int hJob, int projectType, string file, int flags)
        {
            Job opened = null;
            int rc = With(hJob, j =>
            {
                int mode = flags & 0x3;   // LlDomFileMode: 0 open, 1 open or create, 2 create
                if (mode == (int)Dom.LlDomFileMode.Create || (mode == (int)Dom.LlDomFileMode.OpenOrCreate && !File.Exists(file))) j.Project = NewProject(projectType);
                else if (File.Exists(file)) { j.Project = ReadProject(file); opened = j; }
                else return (int)LlError.LL_ERR_CFGNOTFOUND;
                j.ProjectFile = file;
                return 0;
            });
            if (opened != null) AskReplacements(opened, opened.Project, 0);   // outside the lock: the host may call the engine again
            return rc;
        }

        /// <summary>Asks the host (notification callback) whether each file a project names shall be replaced.</summary>
        private static void AskReplacements(Job j, Node project, int loadType)
        {
            if (j.Callback == null) return;
            foreach (var node in AllNodes(project).ToList())
            {
                string key = node.Props.ContainsKey("FileName") ? "FileName" : "ProjectFileName";   // drawings, drilldown projects
                if (!node.Props.TryGetValue(key, out var file) || file == "") continue;
                var data = new LlFileNameReplacement { Path = file, LoadType = loadType, ItemType = (int)(key == "FileName" ? LlItemPathReplaceFileType.Drawing : LlItemPathReplaceFileType.Drilldown) };
                IntPtr p = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(LlFileNameReplacement)));
                try
                {
                    Marshal.StructureToPtr(data, p, false);
                    if (j.Callback(LlFileNameReplacement.CallbackType, p, IntPtr.Zero) != 0)
                        node.Props[key] = ((LlFileNameReplacement)Marshal.PtrToStructure(p, typeof(LlFileNameReplacement))).Path;
                }
                finally { Marshal.DestroyStructure(p, typeof(LlFileNameReplacement)); Marshal.FreeHGlobal(p); }
            }
        }
        internal static int LlProjectSave64(int hJob, string file) => With(hJob, j =>
        {
            if (j.Project == null) return (int)LlError.LL_ERR_NO_PROJECT;
            var w = new StringBuilder("LLSTANDIN-PROJECT 1\n");
            WriteNode(w, j.Project, "");
            File.WriteAllText(file ?? j.ProjectFile, w.ToString());
            return 0;
        });
        internal static int LlProjectSaveCopyAs64(int hJob, string file) => LlProjectSave64(hJob, file);
        internal static int LlProjectClose64(int hJob) => With(hJob, j => { j.Project = null; j.ProjectFile = null; return 0; });

        /// <summary>A new project: its kind and the built-in project parameters (LL.ProjectDescription …), empty.</summary>
        private static Node NewProject(int projectType)
        {
            var project = new Node { Type = ((LlProject)(projectType & 0xF)).ToString() };
            var parameters = project.Objects["ProjectParameters"] = new Node { Type = "ProjectParameters" };
            foreach (LlProjectParameter p in Enum.GetValues(typeof(LlProjectParameter)))
            {
                var node = new Node { Type = "ProjectParameter" };
                node.Props["Name"] = ProjectParameters.ProjectParameterEnum.GetString(p);
                node.Props["Contents"] = "";
                parameters.Subs.Add(node);
            }
            return project;
        }

        private static string Esc(string s) => s.Replace("\\", "\\\\").Replace("\n", "\\n").Replace("\r", "\\r");
        private static string Unesc(string s) => System.Text.RegularExpressions.Regex.Replace(s, @"\\(.)", m => m.Groups[1].Value == "n" ? "\n" : m.Groups[1].Value == "r" ? "\r" : m.Groups[1].Value);

        private static void WriteNode(StringBuilder w, Node n, string ind)
        {
            w.Append(ind).Append("{ ").Append(Esc(n.Type)).Append('\n');
            foreach (var p in n.Props) w.Append(ind).Append("  ").Append(Esc(p.Key)).Append('=').Append(Esc(p.Value)).Append('\n');
            foreach (var o in n.Objects) { w.Append(ind).Append("  @").Append(Esc(o.Key)).Append('\n'); WriteNode(w, o.Value, ind + "  "); }
            foreach (var s in n.Subs) WriteNode(w, s, ind + "  ");
            w.Append(ind).Append("}\n");
        }

        private static Node ReadProject(string file)
        {
            var lines = File.ReadAllLines(file);
            if (lines.Length == 0 || lines[0] != "LLSTANDIN-PROJECT 1") throw new InvalidDataException(file);
            var stack = new Stack<Node>(); Node root = null; string pendingName = null;
            foreach (var raw in lines.Skip(1))
            {
                var l = raw.TrimStart();
                if (l.StartsWith("{ "))
                {
                    var n = new Node { Type = Unesc(l.Substring(2)) };
                    if (stack.Count == 0) root = n;
                    else if (pendingName != null) stack.Peek().Objects[pendingName] = n;
                    else stack.Peek().Subs.Add(n);
                    pendingName = null; stack.Push(n);
                }
                else if (l == "}") stack.Pop();
                else if (l.StartsWith("@")) pendingName = Unesc(l.Substring(1));
                else if (l.Length > 0) { int i = l.IndexOf('='); stack.Peek().Props[Unesc(l.Substring(0, i))] = Unesc(l.Substring(i + 1)); }
            }
            return root;
        }

        internal static int LlDomGetProject64(int hJob, ref IntPtr h)
        {
            IntPtr r = IntPtr.Zero;
            int rc = With(hJob, j => { if (j.Project == null) return (int)LlError.LL_ERR_NO_PROJECT; r = HandleFor(j.Project); return 0; });
            h = r; return rc;
        }
        internal static int LlDomGetCurrentObject64(int hJob, int level, ref IntPtr h) => LlDomGetProject64(hJob, ref h);
        internal static int LlDomGetObject64(IntPtr hObj, string name, ref IntPtr h)
        {
            IntPtr r = IntPtr.Zero;
            int rc = WithNode(hObj, n =>
            {
                if (!n.Objects.TryGetValue(name, out var c)) n.Objects[name] = c = new Node { Type = name };
                if (name == "ChartEngine" && c.Props.Count == 0) { c.Props["DataMode"] = "0"; c.Props["SubTypeIndex"] = "0"; }   // a new chart's engine: simple data, first sub type
                r = HandleFor(c); return 0;
            });
            h = r; return rc;
        }
        internal static int LlDomGetSubObjectCount64(IntPtr hObj, ref int count) { int c = 0; int rc = WithNode(hObj, n => { c = n.Subs.Count; return 0; }); count = c; return rc; }
        internal static int LlDomGetSubObject64(IntPtr hObj, int index, ref IntPtr h)
        {
            IntPtr r = IntPtr.Zero;
            int rc = WithNode(hObj, n => { if (index < 0 || index >= n.Subs.Count) return (int)LlError.LL_ERR_PARAMETER; r = HandleFor(n.Subs[index]); return 0; });
            h = r; return rc;
        }
        internal static int LlDomCreateSubObject64(IntPtr hObj, int index, string type, ref IntPtr h)
        {
            IntPtr r = IntPtr.Zero;
            int rc = WithNode(hObj, n =>
            {
                var c = new Node { Type = type ?? "" };
                if (n.Type == "DrillDownLinks") c.Props["DrillDownType"] = c.Type;   // a drilldown link's kind (0 relation, 1 parameterized)
                n.Subs.Insert(Math.Max(0, Math.Min(index, n.Subs.Count)), c);
                r = HandleFor(c); return 0;
            });
            h = r; return rc;
        }
        internal static int LlDomDeleteSubObject64(IntPtr hObj, int index) =>
            WithNode(hObj, n => { if (index < 0 || index >= n.Subs.Count) return (int)LlError.LL_ERR_PARAMETER; n.Subs.RemoveAt(index); return 0; });
        internal static int LlDomMoveSubObject64(IntPtr hObj, int position, int delta) => WithNode(hObj, n =>
        {
            int to = position + delta;
            if (position < 0 || position >= n.Subs.Count || to < 0 || to >= n.Subs.Count) return (int)LlError.LL_ERR_PARAMETER;
            var c = n.Subs[position]; n.Subs.RemoveAt(position); n.Subs.Insert(to, c); return 0;
        });
        internal static int LlDomSetProperty64(IntPtr hObj, string name, string value) => WithNode(hObj, n => { n.Props[name] = value ?? ""; return 0; });
        internal static int LlDomGetProperty64(IntPtr hObj, string name, StringBuilder sb, int len) =>
            WithNode(hObj, n => name == "ObjectType" ? ToBuffer(n.Type, sb, len) : n.Props.TryGetValue(name, out var v) ? ToBuffer(v, sb, len) : (int)LlError.LL_ERR_UNKNOWN);
        internal static int LlDomGetPropertyV64(IntPtr hObj, string name, ref object value)
        {
            string v = null;
            int rc = WithNode(hObj, n => { v = name == "ObjectType" ? n.Type : n.Props.TryGetValue(name, out var s) ? s : ""; return 0; });
            value = v; return rc;
        }

        // ---- repository: items go to the host's ILlRepository; descriptors are "@2@" + key=value pairs of the stand-in ----
        internal static int LlRepositoryGetNewId64(out object id) { id = "repository://{" + Guid.NewGuid().ToString() + "}"; return 0; }

        internal static int LlRepositoryCreateItemFromBLOB64(string blob, out object descriptor)
        {
            descriptor = null;
            if (blob == null || !blob.StartsWith("@2@")) return (int)LlError.LL_ERR_PARAMETER;
            descriptor = new Descriptor(blob);
            return 0;
        }

        internal static int LlRepositoryCreateItemFromFile64(int hJob, IntPtr repository, string itemId, string parentId, string type, string file, string userData) =>
            LlRepositoryCreateItemFromFileWithHierarchy64(hJob, repository, "", itemId, parentId, type, file, userData);

        internal static int LlRepositoryCreateItemFromFileWithHierarchy64(int hJob, IntPtr repository, string folderId, string itemId, string parentId, string type, string file, string userData)
        {
            if (repository == IntPtr.Zero || string.IsNullOrEmpty(itemId)) return (int)LlError.LL_ERR_PARAMETER;
            bool folder = type == Repository.RepositoryItemType.Folder.Value;   // a folder names itself in "file"
            if (file != null && !folder && !File.Exists(file)) return (int)LlError.LL_ERR_CFGNOTFOUND;
            var d = new Descriptor("@2@");
            d.Values["type"] = type; d.Values["parent"] = parentId ?? ""; d.Values["folder"] = folderId ?? "";
            d.Values["name0"] = folder ? file : file != null ? Path.GetFileNameWithoutExtension(file) : "";
            if (folder) file = null;
            var repo = (Repository.ILlRepository)Marshal.GetObjectForIUnknown(repository);
            IntPtr stream = IntPtr.Zero;
            using (var content = file != null ? File.OpenRead(file) : null)
            {
                try
                {
                    if (content != null) stream = Marshal.GetComInterfaceForObject(new Preview.StreamWrapper(content), typeof(System.Runtime.InteropServices.ComTypes.IStream));
                    object blob; d.GetBLOB(out blob);
                    return repo.Save(IntPtr.Zero, itemId, type, userData, stream, (string)blob) == 0 ? 0 : (int)LlError.LL_ERR_STG_WRITE;
                }
                finally { if (stream != IntPtr.Zero) Marshal.Release(stream); }
            }
        }

        internal static int LlUtilsGetProjectType64(int hJob, string file)
        {
            try { return (int)(LlProject)Enum.Parse(typeof(LlProject), ReadProject(file).Type); }
            catch (Exception ex) when (ex is IOException || ex is ArgumentException || ex is InvalidDataException || ex is UnauthorizedAccessException) { return (int)LlError.LL_ERR_BAD_PROJECTTYPE; }
        }

        /// <summary>A repository item descriptor: type, parent, folder and names per LCID.</summary>
        private sealed class Descriptor : Repository.ILlRepositoryItemDescriptor
        {
            public readonly Dictionary<string, string> Values = new Dictionary<string, string>();
            public Descriptor(string blob)
            {
                foreach (var pair in blob.Substring(3).Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int i = pair.IndexOf('=');
                    Values[Uri.UnescapeDataString(pair.Substring(0, i))] = Uri.UnescapeDataString(pair.Substring(i + 1));
                }
            }
            private string Get(string key) => Values.TryGetValue(key, out var v) ? v : "";
            public int GetItemType(out object type) { type = Get("type"); return 0; }
            public int GetUIDescription(int lcid, out object description)   // the name of the LCID, else any name
            {
                description = Values.TryGetValue("name" + lcid, out var v) && v != "" ? v : Values.Where(x => x.Key.StartsWith("name") && x.Value != "").Select(x => x.Value).FirstOrDefault() ?? "";
                return 0;
            }
            public int SetUIDescription(int lcid, object description)
            {
                if (description == null) { foreach (var k in Values.Keys.Where(k => k.StartsWith("name")).ToList()) Values.Remove(k); }
                else Values["name" + lcid] = description.ToString();
                return 0;
            }
            public int GetBLOB(out object blob) { blob = "@2@" + string.Join("&", Values.Select(v => Uri.EscapeDataString(v.Key) + "=" + Uri.EscapeDataString(v.Value ?? ""))); return 0; }
            public int GetParentId(out object id) { id = Get("parent"); return 0; }
            public int GetFolderId(out object id) { id = Get("folder"); return 0; }
            public int SetFolderId(object id) { Values["folder"] = id as string ?? ""; return 0; }
        }

        // ---- printing ----
        private static int Start(int hJob, int projectType, string file, int mode)
        {
            Job opened = null;
            int rc = With(hJob, j =>
            {
                if (j.Printing) return (int)LlError.LL_ERR_ALREADY_PRINTING;
                if (!string.IsNullOrEmpty(file))
                {
                    if (!File.Exists(file)) return (int)LlError.LL_ERR_CFGNOTFOUND;
                    j.Project = ReadProject(file); j.ProjectFile = file; opened = j;
                }
                j.Printing = true; j.Page = 1; j.Mode = mode; j.ProjectType = projectType & 0xF; j.Printed.Clear(); j.UsedText = null;
                return 0;
            });
            if (opened != null) AskReplacements(opened, opened.Project, 1);
            return rc;
        }
        internal static int LlPrintStart64(int hJob, int projectType, string file, int mode, int reserved) => Start(hJob, projectType, file, mode);
        internal static int LlPrintWithBoxStart64(int hJob, int projectType, string file, int mode, int box, IntPtr wnd, string title) => Start(hJob, projectType, file, mode);
        /// <summary>Records the defined fields (variables); a row of a data print: its table's name and the names defined for the row.</summary>
        private static int Record(int hJob, bool fields, string table = null) => With(hJob, j =>
        {
            if (!j.Printing) return (int)LlError.LL_ERR_NOT_YET_PRINTING;
            var set = fields ? j.Fields : j.Variables;
            var names = table == null ? set.Keys.ToList() : j.RowNames.Where(set.ContainsKey).ToList();
            j.Printed.Add((table == null ? "" : table + "\t") + string.Join("\t", names.Select(n => n + "=" + set[n].Key)));
            return 0;
        });
        internal static int LlPrint64(int hJob) => Record(hJob, false);
        internal static int LlPrintFields64(int hJob) => Record(hJob, true);
        internal static int LlPrintFieldsEnd64(int hJob) => With(hJob, j => j.Printing ? 0 : (int)LlError.LL_ERR_NOT_YET_PRINTING);
        internal static bool LlPrintCheckLineFit64(int hJob) => true;
        internal static int LlPrintGetCurrentPage64(int hJob) => With(hJob, j => j.Page);
        internal static int LlPrintAbort64(int hJob) => With(hJob, j => { j.Printing = false; return 0; });
        internal static int LlPrintUpdateBox64(int hJob) => With(hJob, j => 0);
        internal static int LlPrintSetBoxText64(int hJob, string text, int percent) => With(hJob, j => 0);
        internal static int LlPrintEnd64(int hJob, int pages)
        {
            Job job; DataProviders.ILlDataProvider provider = null; int rc = 0;
            lock (Sync) if (Jobs.TryGetValue(hJob, out job) && job.Printing) { provider = job.DataProvider; job.DataProvider = null; }
            try { if (provider != null) PrintData(hJob, job, provider); }   // outside the lock: the data source defines fields
            finally { rc = PrintEnd(hJob, pages); }
            if (rc == 0 && job != null && (job.Mode & 0x3) == 1 && job.PreviewControl != IntPtr.Zero && job.Project != null) Drilldown(job, job.Project, job.Printed.ToList());
            return rc;
        }
        private static int PrintEnd(int hJob, int pages) => With(hJob, j =>
        {
            if (!j.Printing) return (int)LlError.LL_ERR_NOT_YET_PRINTING;
            j.Printing = false;
            DrawExtensions(j, (j.Mode & 0x3) == 2 ? 2 : j.Mode & 0x3);
            // the export target: LlXSetParameter(…, "Export.File") in "Export.Path", else the print option string 8 (export file)
            j.Strings.TryGetValue(j.Strings.Keys.FirstOrDefault(k => k.EndsWith("|Export.File")) ?? "", out var target);
            j.Strings.TryGetValue(j.Strings.Keys.FirstOrDefault(k => k.EndsWith("|Export.Path")) ?? "", out var path);
            if ((j.Mode & 0x3) == 1)   // preview: a preview file <project>.ll in the preview path, RecordsPerPage records a page
            {
                var w = new List<string> { "LLSTANDIN-PREVIEW 1", "job=" + Path.GetFileNameWithoutExtension(j.ProjectFile ?? "") };
                for (int i = 0; i < j.Printed.Count; i++) { if (i % RecordsPerPage == 0) w.Add("page"); w.Add(j.Printed[i]); }
                File.WriteAllLines(PreviewFile(j, j.ProjectFile), w);
            }
            else if (!string.IsNullOrEmpty(target))
            {
                File.WriteAllLines(string.IsNullOrEmpty(path) ? target : Path.Combine(path, target), j.Printed);
            }
            return 0;
        });

        // ---- data print (a data source handed on as LlOption.DataProvider): each table of the project (a "Table" object: its TableId, else
        // the first table added) opens through OpenTable; for each row MoveNext, DefineRow (with the relations to parent tables not
        // printed above it as parent path) and a record; then each sub-table of the table (a "Table" below it) opens through
        // OpenChildTable of the current row by the relation from the table to the sub-table's one, its records after their parent's ----
        private static void PrintData(int hJob, Job j, DataProviders.ILlDataProvider root)
        {
            string first; List<Node> tables;
            lock (Sync) { first = j.Tables.FirstOrDefault(); tables = j.Project == null ? new List<Node>() : TableNodes(j.Project).ToList(); }
            if (tables.Count == 0) PrintTable(hJob, j, root, null, first, null);
            foreach (var table in tables) PrintTable(hJob, j, root, null, TableId(table) ?? first, table);
        }

        private static IEnumerable<Node> TableNodes(Node n) => n.Objects.Values.Concat(n.Subs).SelectMany(c => c.Type == "Table" ? new[] { c } : TableNodes(c));
        private static string TableId(Node table) => table.Props.TryGetValue("TableId", out var id) && id != "" ? id : null;

        private static void PrintTable(int hJob, Job j, DataProviders.ILlDataProvider source, string relation, string table, Node tableNode)
        {
            object opened = null;
            if (table == null || (relation == null ? source.OpenTable(table, out opened) : source.OpenChildTable(relation, out opened)) != 0) return;
            if (!(opened is DataProviders.ILlDataProvider node)) return;
            string[] parents;
            var subs = new List<KeyValuePair<Node, string>>();   // the sub-tables with the relation from the table to each
            lock (Sync)
            {
                parents = j.Relations.Where(r => r.Value[0] == table && !j.PrintPath.Contains(r.Value[1])).Select(r => r.Key).ToArray(); j.PrintPath.Add(table);
                foreach (var sub in tableNode == null ? new List<Node>() : TableNodes(tableNode).ToList())
                {
                    string childRelation = j.Relations.Where(r => r.Value[0] == TableId(sub) && r.Value[1] == table).Select(r => r.Key).FirstOrDefault();
                    if (childRelation != null) subs.Add(new KeyValuePair<Node, string>(sub, childRelation));
                }
            }
            var mode = DataProviders.DataDefinitionModes.BaseIdentifiers | DataProviders.DataDefinitionModes.RealDataForPrint | (parents.Length > 0 ? DataProviders.DataDefinitionModes.ParentIdentifiers : 0);
            try
            {
                while (node.MoveNext() == 0)
                {
                    lock (Sync) j.RowNames = new List<string>();
                    object parentPath = parents;
                    node.DefineRow((int)mode, ref parentPath);
                    Record(hJob, j.ProjectType == (int)LlProject.List, table);
                    foreach (var sub in subs) PrintTable(hJob, j, node, sub.Value, TableId(sub.Key), sub.Key);
                }
            }
            finally
            {
                node.Dispose();
                lock (Sync) { j.PrintPath.RemoveAt(j.PrintPath.Count - 1); j.RowNames = null; }
            }
        }
        internal static int LlPrintDbGetCurrentTable64(int hJob, StringBuilder sb, int len, bool completePath) =>
            With(hJob, j => ToBuffer(completePath ? string.Join(".", j.PrintPath) : j.PrintPath.LastOrDefault(), sb, len));

        /// <summary>Draws the project's objects of registered designer extensions on a page (A4, 1/10 mm), as the renderer does.</summary>
        private static void DrawExtensions(Job j, int destination)
        {
            if (j.Project == null || j.Extensions.Count == 0) return;
            using (var page = new System.Drawing.Bitmap(2100, 2970))
            using (var g = System.Drawing.Graphics.FromImage(page))
            {
                foreach (var node in ExtensionNodes(j))
                {
                    if (!j.Extensions.TryGetValue(node.Props["ObjectTypeLLX"], out var prototype)) continue;
                    var extension = Instance(prototype, node, new NotifySink());
                    node.Objects.TryGetValue("Position", out var pos);
                    Func<string, int> v = k => pos != null && pos.Props.TryGetValue(k, out var x) && int.TryParse(x, out var i) ? i / 100 : 0;
                    var rect = new RECT { left = v("Left"), top = v("Top"), right = v("Left") + v("Width"), bottom = v("Top") + v("Height") };
                    IntPtr hdc = g.GetHdc();
                    try { extension.Show(hdc, ref rect, IntPtr.Zero, IntPtr.Zero, 0, destination, false); }
                    finally { g.ReleaseHdc(hdc); }
                }
            }
        }

        private static IEnumerable<Node> AllNodes(Node n) => new[] { n }.Concat(n.Objects.Values.SelectMany(AllNodes)).Concat(n.Subs.SelectMany(AllNodes));

        // ---- designer: no window here; a session opens (or creates) the project, keeps the prohibitions, edits the objects of the
        // host's designer extensions that the project holds (not those prohibited by name), inserts one object of each other
        // extension (when the host's creation succeeds) and saves the project ----
        internal static int LlDefineLayout64(int hJob, IntPtr wnd, string title, int projectType, string file)
        {
            Job job = null;
            int rc = With(hJob, j =>
            {
                if (string.IsNullOrEmpty(file)) return (int)LlError.LL_ERR_PARAMETER;
                j.Project = File.Exists(file) ? ReadProject(file) : NewProject(projectType);
                j.ProjectFile = file;
                job = j; return 0;
            });
            if (rc < 0) return rc;
            foreach (var extension in job.Extensions.ToList())   // outside the lock: the host's events may call the engine
            {
                var held = ExtensionNodes(job).Where(n => n.Props["ObjectTypeLLX"] == extension.Key).ToList();
                foreach (var node in held.Where(n => !job.Prohibited.Contains("object " + (n.Props.TryGetValue("Name", out var name) ? name : ""))))
                {
                    var sink = new NotifySink();
                    var copy = Instance(extension.Value, node, sink);
                    copy.Edit(wnd, new PointInt());
                    if (sink.Changed) SaveParameters(copy, node);
                }
                if (held.Count > 0) continue;
                var created = Instance(extension.Value, null, new NotifySink());
                if (created.FirstCreation(wnd) != 0) continue;   // the host did not create it
                var newNode = new Node { Type = "LLX" };
                newNode.Props["ObjectTypeLLX"] = newNode.Props["Name"] = extension.Key;
                SaveParameters(created, newNode);
                lock (Sync)
                {
                    if (!job.Project.Objects.TryGetValue("Objects", out var objects)) job.Project.Objects["Objects"] = objects = new Node { Type = "Objects" };
                    objects.Subs.Add(newNode);
                }
            }
            return LlProjectSave64(hJob, file);
        }

        private static IEnumerable<Node> ExtensionNodes(Job j) => AllNodes(j.Project).Where(n => n.Type == "LLX" && n.Props.ContainsKey("ObjectTypeLLX")).ToList();

        /// <summary>A copy of a registered extension for one object, with the object's stored parameters, as the engine makes it.</summary>
        private static IDesignerObject Instance(IDesignerObject prototype, Node node, NotifySink sink)
        {
            prototype.Clone(out object copy);
            var o = (IDesignerObject)copy;
            o.SetNtfySink(sink);
            if (node != null && node.Props.TryGetValue("Parameters", out var p)) o.SetParameters(new ParameterStream(Convert.FromBase64String(p)));
            return o;
        }

        private static void SaveParameters(IDesignerObject o, Node node)
        {
            var stream = new ParameterStream(null);
            o.GetParameters(stream);
            lock (Sync) node.Props["Parameters"] = Convert.ToBase64String(stream.Data.ToArray());
        }

        /// <summary>The engine's notification sink of an extension object: notes a change.</summary>
        private sealed class NotifySink : IDesignerObjectNotifySink, IDesignerObjectNotifySink2
        {
            public bool Changed;
            public int UpdateView(int flags, bool immediate) { Changed |= (flags & 2) != 0; return 0; }
            public int ResetIdleIterationCounter() => 0;
        }

        /// <summary>The engine's stream of an extension object's parameters.</summary>
        private sealed class ParameterStream : ILlStream
        {
            public readonly MemoryStream Data;
            public ParameterStream(byte[] data) { Data = data == null ? new MemoryStream() : new MemoryStream(data); }
            public int Read(IntPtr buffer, int count, out int read)
            {
                var b = new byte[count]; read = Data.Read(b, 0, count);
                Marshal.Copy(b, 0, buffer, read); return 0;
            }
            public int Write(IntPtr buffer, int count, out int written)
            {
                var b = new byte[count]; Marshal.Copy(buffer, b, 0, count);
                Data.Write(b, 0, count); written = count; return 0;
            }
            public int Seek(long offset, int origin, out long position) { position = Data.Seek(offset, (SeekOrigin)origin); return 0; }
        }
        internal static int LlDesignerProhibitAction64(int hJob, int action) => With(hJob, j => { j.Prohibited.Add("action " + action); return 0; });
        internal static int LlDesignerProhibitFunction64(int hJob, string function) => With(hJob, j => { j.Prohibited.Add("function " + function); return 0; });
        internal static int LlDesignerProhibitEditingObject64(int hJob, string name) => With(hJob, j => { j.Prohibited.Add("object " + name); return 0; });
        internal static int LlDesignerAddAction64(int hJob, int id, int flags, string text, string hierarchy, string tooltip, int icon, IntPtr p) =>
            With(hJob, j => { j.Strings["Action" + id] = text; return 0; });

        // ---- drilldown: a preview in the host's preview control (LlAssociatePreviewControl) or in the preview window
        // (LlPreviewDisplay, no window here) follows each relation drilldown link of its project for the first record: it asks the
        // host to start the drilldown job (LlDrilldownJobInfo) and, when the host took it, to finalize it as its tab closes ----
        internal static int LlAssociatePreviewControl64(int hJob, IntPtr control, int flags) => With(hJob, j => { j.PreviewControl = control; return 0; });
        internal static int LlPreviewDisplay64(int hJob, string projectFile, string path, IntPtr wnd)
        {
            Job job = null; List<string> records = null;
            int rc = With(hJob, j =>
            {
                string file = string.IsNullOrEmpty(path) ? PreviewFile(j, projectFile) : Path.Combine(path, Path.GetFileNameWithoutExtension(projectFile) + ".ll");
                if (!File.Exists(file)) return (int)LlError.LL_ERR_NO_PREVIEWFILES;
                records = File.ReadAllLines(file).Skip(2).Where(l => l != "page").ToList();
                job = j; return 0;
            });
            if (rc == 0 && File.Exists(projectFile)) Drilldown(job, ReadProject(projectFile), records);
            return rc;
        }

        private static void Drilldown(Job j, Node project, IList<string> records)
        {
            if (j.Callback == null || records.Count == 0) return;
            var first = records[0].Split('\t').Select(f => f.Split(new[] { '=' }, 2)).Where(f => f.Length == 2).ToDictionary(f => f[0], f => f[1]);
            foreach (var link in AllNodes(project).Where(n => n.Props.TryGetValue("DrillDownType", out var t) && t == "0" && n.Props.ContainsKey("ProjectFileName")).ToList())
            {
                Func<string, string> p = k => link.Props.TryGetValue(k, out var v) ? v : "";
                var info = new LlDrilldownJobInfo
                {
                    Size = Marshal.SizeOf(typeof(LlDrilldownJobInfo)), RelationName = p("RelationID"), ParentTableName = p("ParentTableID"), TableName = p("ChildTableID"),
                    ParentKey = p("ParentKeyField"), ChildKey = p("ChildKeyField"), KeyValue = first.TryGetValue(p("ParentKeyField"), out var key) ? key : "",
                    ProjectFileName = p("ProjectFileName"), PreviewFileName = PreviewFile(j, p("ProjectFileName")), JobId = (int)++_nextHandle
                };
                foreach (var function in new[] { LlDrilldownJob.Start, LlDrilldownJob.Finalize })
                {
                    info.Function = (int)function;
                    IntPtr ptr = Marshal.AllocHGlobal(info.Size);
                    try { Marshal.StructureToPtr(info, ptr, false); if (j.Callback(ListLabel.DrilldownCallbackType, ptr, IntPtr.Zero) == 0) break; }
                    finally { Marshal.DestroyStructure(ptr, typeof(LlDrilldownJobInfo)); Marshal.FreeHGlobal(ptr); }
                }
            }
        }

        // ---- preview files (storage) ----
        internal const int RecordsPerPage = 40;
        private sealed class Storage { public string File; public List<KeyValuePair<string, List<List<string>>>> Jobs = new List<KeyValuePair<string, List<List<string>>>>(); public int Job; }
        private static readonly Dictionary<IntPtr, Storage> Storages = new Dictionary<IntPtr, Storage>();

        private static string PreviewFile(Job j, string projectFile)
        {
            string dir = j.Strings.TryGetValue("PreviewPath", out var p) && p != "" ? p : Path.GetDirectoryName(Path.GetFullPath(projectFile ?? "."));
            return Path.Combine(dir, Path.GetFileNameWithoutExtension(projectFile ?? "") + ".ll");
        }
        internal static int LlPreviewSetTempPath64(int hJob, string path) => With(hJob, j => { j.Strings["PreviewPath"] = path ?? ""; return 0; });
        internal static int LlPreviewDeleteFiles64(int hJob, string projectFile, string path) => With(hJob, j =>
        {
            string file = string.IsNullOrEmpty(path) ? PreviewFile(j, projectFile) : Path.Combine(path, Path.GetFileNameWithoutExtension(projectFile) + ".ll");
            if (!File.Exists(file)) return (int)LlError.LL_ERR_NO_PREVIEWFILES;
            File.Delete(file); return 0;
        });
        internal static IntPtr LlStgsysStorageOpen64(string file, string tempPath, bool readOnly, bool oneJob)
        {
            if (!File.Exists(file)) return IntPtr.Zero;
            var lines = File.ReadAllLines(file);
            if (lines.Length == 0 || lines[0] != "LLSTANDIN-PREVIEW 1") return IntPtr.Zero;
            var st = new Storage { File = file, Job = 1 };
            foreach (var l in lines.Skip(1))
            {
                if (l.StartsWith("job=")) st.Jobs.Add(new KeyValuePair<string, List<List<string>>>(l.Substring(4), new List<List<string>>()));
                else if (l == "page") st.Jobs.Last().Value.Add(new List<string>());
                else st.Jobs.Last().Value.Last().Add(l);
            }
            lock (Sync) { var h = new IntPtr(++_nextHandle); Storages[h] = st; return h; }
        }
        private static int WithStorage(IntPtr h, Func<Storage, int> f) { lock (Sync) return Storages.TryGetValue(h, out var st) ? f(st) : (int)LlError.LL_ERR_STG_BADHANDLE; }
        private static List<List<string>> Pages(Storage st) => st.Jobs[st.Job - 1].Value;
        internal static int LlStgsysStorageClose64(IntPtr h) { lock (Sync) return Storages.Remove(h) ? 0 : (int)LlError.LL_ERR_STG_BADHANDLE; }
        internal static int LlStgsysGetJobCount64(IntPtr h) => WithStorage(h, st => st.Jobs.Count);
        internal static int LlStgsysSetJob64(IntPtr h, int job) => WithStorage(h, st => { if (job < 1 || job > st.Jobs.Count) return (int)LlError.LL_ERR_PARAMETER; st.Job = job; return 0; });
        internal static int LlStgsysGetPageCount64(IntPtr h) => WithStorage(h, st => Pages(st).Count);
        internal static int LlStgsysGetLastError64(IntPtr h) => 0;
        internal static int LlStgsysGetJobOptionStringEx64(IntPtr h, string key, StringBuilder sb, int len) =>
            WithStorage(h, st => key == "ProjectName" ? ToBuffer(st.Jobs[st.Job - 1].Key, sb, len) : (int)LlError.LL_ERR_PARAMETER);
        internal static int LlStgsysGetPageOptionString64(IntPtr h, int page, int option, StringBuilder sb, int len) => WithStorage(h, st =>
            page < 1 || page > Pages(st).Count ? (int)LlError.LL_ERR_PARAMETER : ToBuffer(string.Join("\n", Pages(st)[page - 1]), sb, len));   // the page's text
        internal static int LlStgsysDeletePage64(IntPtr h, int page) => WithStorage(h, st => { if (page < 1 || page > Pages(st).Count) return (int)LlError.LL_ERR_PARAMETER; Pages(st).RemoveAt(page - 1); return 0; });
        internal static int LlStgsysConvert64(IntPtr h, string target, string format) => WithStorage(h, st =>
        {
            if (!string.Equals(format, "TXT", StringComparison.OrdinalIgnoreCase)) return (int)LlError.LL_ERR_PARAMETER;
            File.WriteAllLines(target, Pages(st).SelectMany(p => p));
            return 0;
        });

        // ---- printer settings files: "<project>.<printer extension>" with a printer name per LlPrinterIndex ----
        private static string PrinterFile(Job j, int projectType, string file)
        {
            if (File.Exists(file) && File.ReadLines(file).FirstOrDefault() == "LLSTANDIN-PRINTER 1") return file;
            var type = (LlProject)(projectType & 0xF);
            int option = type == LlProject.Label ? (int)LlOptionString.Label_PrinterSettingsFileExtension : type == LlProject.Card ? (int)LlOptionString.Card_PrinterSettingsFileExtension : (int)LlOptionString.List_PrinterSettingsFileExtension;
            string ext = j.Strings.TryGetValue("O" + option, out var e) && e != "" ? e : type == LlProject.Label ? "lbp" : type == LlProject.Card ? "crp" : "lsp";
            return Path.ChangeExtension(file, ext);
        }
        internal static int LlSetPrinterInPrinterFile64(int hJob, int projectType, string file, int index, string printer, IntPtr devMode) => With(hJob, j =>
        {
            if (string.IsNullOrEmpty(file) || string.IsNullOrEmpty(printer)) return (int)LlError.LL_ERR_PARAMETER;
            string pf = PrinterFile(j, projectType, file);
            var lines = (File.Exists(pf) ? File.ReadAllLines(pf).Skip(1) : Enumerable.Empty<string>()).Where(l => !l.StartsWith(index + "=")).ToList();
            lines.Insert(0, "LLSTANDIN-PRINTER 1"); lines.Add(index + "=" + printer);
            File.WriteAllLines(pf, lines);
            return 0;
        });
        internal static int LlGetPrinterFromPrinterFile64(int hJob, int projectType, string file, int index, StringBuilder sb, ref int nameLength, IntPtr devMode, ref int devModeSize)
        {
            string name = null;
            int rc = With(hJob, j =>
            {
                string pf = PrinterFile(j, projectType, file);
                if (!File.Exists(pf)) return (int)LlError.LL_ERR_NOPRINTERCFG;
                var printers = File.ReadAllLines(pf).Skip(1).Select(l => l.Split(new[] { '=' }, 2)).ToDictionary(a => int.Parse(a[0]), a => a[1]);
                if (!printers.TryGetValue(index, out name) && !printers.TryGetValue(0, out name)) return (int)LlError.LL_ERR_NOPRINTERCFG;
                return 0;
            });
            if (rc < 0) return rc;
            if (sb == null || devMode == IntPtr.Zero) { nameLength = name.Length + 1; devModeSize = Marshal.SizeOf(typeof(DEVMODE)); return 0; }
            sb.Clear().Append(name);
            Marshal.StructureToPtr(new DEVMODE { dmDeviceName = name, dmSize = (short)Marshal.SizeOf(typeof(DEVMODE)) }, devMode, false);
            return 0;
        }

        // ---- RTF objects: text kept per object; flag 1 asks for plain text (control words and groups stripped) ----
        private static readonly Dictionary<IntPtr, string> Rtf = new Dictionary<IntPtr, string>();
        internal static IntPtr LlRTFCreateObject64(int hJob) { lock (Sync) { if (!Jobs.ContainsKey(hJob)) return IntPtr.Zero; var h = new IntPtr(++_nextHandle); Rtf[h] = ""; return h; } }
        internal static int LlRTFDeleteObject64(int hJob, IntPtr h) { lock (Sync) return Rtf.Remove(h) ? 0 : (int)LlError.LL_ERR_PARAMETER; }
        internal static int LlRTFSetTextEx64(int hJob, IntPtr h, int flags, string text) { lock (Sync) { if (!Rtf.ContainsKey(h)) return (int)LlError.LL_ERR_PARAMETER; Rtf[h] = text ?? ""; return 0; } }
        private static string RtfText(IntPtr h, int flags)
        {
            string t = Rtf[h];
            return (flags & 1) == 0 ? t : System.Text.RegularExpressions.Regex.Replace(t, @"\\[a-z]+-?\d* ?|[{}]", "").Trim();
        }
        internal static int LlRTFGetTextLength64(int hJob, IntPtr h, int flags) { lock (Sync) return Rtf.ContainsKey(h) ? RtfText(h, flags).Length : (int)LlError.LL_ERR_PARAMETER; }
        internal static int LlRTFGetText64(int hJob, IntPtr h, int flags, StringBuilder sb, int len) { lock (Sync) return Rtf.ContainsKey(h) ? ToBuffer(RtfText(h, flags), sb, len) : (int)LlError.LL_ERR_PARAMETER; }

        // ---- mail jobs: options by name; SendFile sends by SMTP to SMTP.ServerAddress[:SMTP.ServerPort] ----
        private static readonly Dictionary<IntPtr, Dictionary<string, string>> Mails = new Dictionary<IntPtr, Dictionary<string, string>>();
        internal static IntPtr LsMailJobOpen64(int language) { lock (Sync) { var h = new IntPtr(++_nextHandle); Mails[h] = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase); return h; } }
        internal static int LsMailJobClose64(IntPtr h) { lock (Sync) return Mails.Remove(h) ? 0 : (int)LlError.LL_ERR_PARAMETER; }
        internal static int LsMailSetOptionString64(IntPtr h, string key, string value) { lock (Sync) { if (!Mails.TryGetValue(h, out var m)) return (int)LlError.LL_ERR_PARAMETER; m[key] = value ?? ""; return 0; } }
        internal static int LsMailGetOptionString64(IntPtr h, string key, StringBuilder sb, int len) { lock (Sync) return Mails.TryGetValue(h, out var m) ? ToBuffer(m.TryGetValue(key, out var v) ? v : "", sb, len) : (int)LlError.LL_ERR_PARAMETER; }
        internal static int LsMailSendFile64(IntPtr h, IntPtr wnd)
        {
            Dictionary<string, string> m;
            lock (Sync) { if (!Mails.TryGetValue(h, out m)) return (int)LlError.LL_ERR_PARAMETER; m = new Dictionary<string, string>(m, StringComparer.OrdinalIgnoreCase); }
            Func<string, string> o = k => m.TryGetValue(k, out var v) ? v : "";
            if (o("To") == "" || o("SMTP.ServerAddress") == "") return (int)LlError.LL_ERR_PARAMETER;
            using (var mail = new System.Net.Mail.MailMessage { Subject = o("Subject"), Body = o("Body") })
            using (var smtp = new System.Net.Mail.SmtpClient(o("SMTP.ServerAddress"), int.TryParse(o("SMTP.ServerPort"), out var port) ? port : 25))
            {
                mail.From = new System.Net.Mail.MailAddress(o("From") != "" ? o("From") : o("SMTP.SenderAddress"));
                mail.To.Add(o("To").Replace(';', ','));
                if (o("CC") != "") mail.CC.Add(o("CC").Replace(';', ','));
                foreach (var file in o("AttachmentList").Split(new[] { '\t', ';' }, StringSplitOptions.RemoveEmptyEntries)) mail.Attachments.Add(new System.Net.Mail.Attachment(file));
                if (o("SMTP.User") != "") smtp.Credentials = new System.Net.NetworkCredential(o("SMTP.User"), o("SMTP.Password"));
                smtp.EnableSsl = o("SecureConnection") == "1";
                try { smtp.Send(mail); return 0; }
                catch (System.Net.Mail.SmtpException) { return (int)LlError.LL_ERR_NODESTINATION; }
            }
        }

        // ---- Win32 ----
        internal static int controlfp(int value, int mask) => 0;
        /// <summary>
        /// Win32 SetErrorMode sets the process error mode and returns the previous one; this stub
        /// sets nothing and returns the mode it was given.
        /// </summary>
        internal static ErrorModes SetErrorMode(ErrorModes mode) => mode;
        internal static uint GetThreadLocale() => (uint)System.Globalization.CultureInfo.CurrentCulture.LCID;
        /// <summary>
        /// Win32 SetThreadLocale changes the thread's locale; this stub changes nothing, so
        /// GetThreadLocale keeps giving the LCID of the current culture.
        /// </summary>
        internal static bool SetThreadLocale(uint lcid) => true;
        /// <summary>
        /// Win32 LoadLibrary loads the module and returns its handle; this stub loads nothing and
        /// returns null, the value Win32 gives on failure, and GetProcAddress below likewise finds
        /// no function.
        /// </summary>
        internal static IntPtr LoadLibrary(string file) => IntPtr.Zero;
        internal static IntPtr GetProcAddress(IntPtr module, string name) => IntPtr.Zero;
        /// <summary>
        /// Win32 GetActiveWindow returns the active window of the calling thread; this stub always
        /// returns null, as Win32 does when no window is active.
        /// </summary>
        internal static IntPtr GetActiveWindow() => IntPtr.Zero;
        /// <summary>
        /// Win32 LoadString copies the resource string and returns its length; this stub copies
        /// nothing and returns 0, as Win32 does for a string that is not found.
        /// </summary>
        internal static int LoadString(IntPtr module, uint id, StringBuilder sb, int len) => 0;
        /// <summary>
        /// Win32 GlobalLock locks the block and returns a pointer to its first byte, which equals
        /// the handle only for fixed memory; this stub returns the handle unchanged and keeps no
        /// lock count.
        /// </summary>
        internal static IntPtr GlobalLock(IntPtr h) => h;
        /// <summary>
        /// Win32 GlobalUnlock decrements the lock count; this stub keeps none and always returns
        /// false.
        /// </summary>
        internal static bool GlobalUnlock(IntPtr h) => false;
        /// <summary>
        /// Win32 GlobalSize gives the size of any global block; here only handles recorded in
        /// HGlobalSizes have a size, and every other handle gives 0.
        /// </summary>
        internal static IntPtr GlobalSize(IntPtr h) { lock (Sync) return new IntPtr(HGlobalSizes.TryGetValue(h, out var s) ? s : 0); }
        internal static IntPtr GlobalFree(IntPtr h)
        {
            // Win32 GlobalFree frees any global handle and returns the handle on failure; this
            // stub frees only handles recorded in HGlobalSizes and returns null for every handle.
            lock (Sync) { if (h != IntPtr.Zero && HGlobalSizes.Remove(h)) Marshal.FreeHGlobal(h); }
            return IntPtr.Zero;
        }
        /// <summary>
        /// Win32 GetObjectType returns the kind of a GDI object; this stub returns 0, the value
        /// Win32 gives for an invalid handle.
        /// </summary>
        internal static int GetObjectType(IntPtr h) => 0;
        /// <summary>
        /// Win32 DeleteObject frees the GDI object; this stub frees nothing and reports success.
        /// </summary>
        internal static bool DeleteObject(IntPtr h) => true;
        /// <summary>
        /// Win32 DeleteEnhMetaFile frees the metafile handle; this stub frees nothing and reports
        /// success.
        /// </summary>
        internal static bool DeleteEnhMetaFile(IntPtr h) => true;
    }
}
