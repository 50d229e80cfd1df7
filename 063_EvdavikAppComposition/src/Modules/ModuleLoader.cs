/*
 * Loads assemblies together with everything they reference and wraps each one in an XDLL
 * registered once by name. Classes carrying EnumClassAttribute are collected into per-module
 * buckets. Load walks each requested assembly depth-first through LoadDLL, which records new
 * modules in a DllStack. XDLL.LoadDependencies then folds each walk into a single top-level
 * module. Failures are gathered with the reference chain that led to them and printed once loading
 * ends.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using System.Reflection;
using System.IO;
using Evdavik.Infrastructure.Attributes;
using Evdavik.AppComposition.Markup;
using Evdavik.Services;

namespace Evdavik.AppComposition.Modules
{
    public abstract class ModuleLoader
    {
        /// <summary>
        /// Name prefixes compared ignoring case. A skipped assembly's references are not walked
        /// through it.
        /// </summary>
        private static readonly string[] blackliststart = new string[]{ "System.", "Microsoft.", "Telerik", "Interop.", "mscorlib.", "SolroTo.Licensing.Client.", "WindowsBase." };

        private static HashSet<string> blacklistequals = new HashSet<string>(new string[]{ "mscorlib", "System", "netstandard", "SharpZipLib", "WindowsBase", "PresentationFramework", "PresentationCore", "WindowsFormsIntegration" }, StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Holds every module this loader has created, keyed by simple name, ignoring case. It also
        /// acts as the visited set that stops repeated and cyclic loads.
        /// </summary>
        private readonly Dictionary<string, XDLL> dlls;

        public abstract Evdavik.Intern.ServiceInformation GetLoaderService();

        public ModuleLoader()
        {
            this.dlls = new Dictionary<string, XDLL>(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Set by Load to the top-level modules of the latest call. It is null before any load, and
        /// after a call that received no names.
        /// </summary>
        public List<XDLL> toplevelmodules
        {
            get;
            private set;
        }

        public XDLL[] modules
        {
            get { return dlls.Values.ToArray(); }
        }

        /// <summary>
        /// Returns false for a null or empty array, and also when any module failed, after the
        /// problems are printed. Empty entries are skipped, and each file is loaded from its own
        /// directory with a fresh DllStack.
        /// </summary>
        public bool Load(string[] codebase)
        {
            toplevelmodules = null;
            if (codebase == null)
                return false;
            if (codebase.Length == 0)
                return false;
            toplevelmodules = new List<XDLL>();
            var problems = new List<string>();
            foreach (var x in codebase)
            {
                if (string.IsNullOrEmpty(x)) continue;
                var codefile = new FileInfo(x);
                var stack = new DllStack(codefile.DirectoryName, problems);
                LoadDLL(stack, new AssName(codefile.Name));
                // If the file was already loaded or blacklisted, newitems is empty and nothing is
                // added.
                XDLL.LoadDependencies(stack.newitems);
                toplevelmodules.AddRange(stack.newitems);
            }
            if (problems.Count > 0)
                Central.Instance.LocaleConsole().Prompt(string.Join("\r\n", problems.ToArray()), ConsoleCategory.Status);
            return problems.Count == 0;
        }
        /// <summary>
        /// Loads modules by AssName from one directory with a single shared DllStack, so the
        /// assembly cache carries over between modules. Problems are printed but not returned.
        /// </summary>
        public void Load(IEnumerable<AssName> codebase, string DLLPath)
        {
            toplevelmodules = null;
            if (codebase != null)
            {
                toplevelmodules = new List<XDLL>();
                var stack = new DllStack(DLLPath, new List<string>());
                foreach (var x in codebase)
                {
                    // Only referencestack empties itself, through LoadDLL's finally block.
                    // newitems must be cleared for each module, or earlier walks would be folded
                    // in again.
                    stack.newitems.Clear();
                    LoadDLL(stack, x);
                    XDLL.LoadDependencies(stack.newitems);
                    toplevelmodules.AddRange(stack.newitems);
                }
                var problems = stack.Problems;
                if (problems != null)
                    Central.Instance.LocaleConsole().Prompt(string.Join("\r\n", problems), ConsoleCategory.Status);
            }
        }
        /// <summary>
        /// Per-walk state: the modules newly created in visit order, the chain currently being
        /// loaded (used for error traces), and a cache of assemblies by simple name seeded from the
        /// current domain.
        /// </summary>
        protected class DllStack
        {
            public readonly List<XDLL> newitems;
            public readonly Stack<XDLL> referencestack;
            private readonly List<string> problems;
            private Dictionary<string, Assembly> m_assemblies;
            public string path
            {
                get;
                private set;
            }

            public DllStack(string path, List<string> problems = null)
            {
                this.path = path;
                newitems = new List<XDLL>();
                referencestack = new Stack<XDLL>();
                this.problems = problems;
                m_assemblies = new Dictionary<string, Assembly>(StringComparer.OrdinalIgnoreCase);
                foreach (var x in AppDomain.CurrentDomain.GetAssemblies().Where(x => !x.IsDynamic))
                    m_assemblies[x.GetName().Name] = x;
            }

            public void AddAssembly(Assembly ass)
            {
                m_assemblies.Add(ass.GetName().Name, ass);
            }
            public Assembly GetAssembly(string name)
            {
                Assembly ass;
                if (m_assemblies.TryGetValue(name, out ass))
                    return ass;
                return null;
            }
            public void Reset(string path)
            {
                this.path = path;
                this.newitems.Clear();
                this.referencestack.Clear();
            }

            /// <summary>
            /// Collects the message when a problem list was supplied. Otherwise it reports the
            /// message at once, wrapping the original exception.
            /// </summary>
            public void AddProblem(string message, Exception ex)
            {
                if (problems != null)
                    problems.Add(message);
                else
                    Central.Instance.ErrorHandler().ReportError(new Exception(message, ex));
            }

            public IEnumerable<string> Problems
            {
                get
                {
                    // Returns null rather than an empty list when nothing went wrong.
                    return problems != null && problems.Count > 0 ? problems : null;
                }
            }
        }

        /// <summary>
        /// Subclasses may return a subclass such as DLL. DLL casts every dependency, so all modules
        /// must then be of that type.
        /// </summary>
        protected virtual XDLL CreateDLL(string name)
        {
            return new XDLL(name);
        }

        /// <summary>
        /// Adds one AppEnum for each EnumClassAttribute declared directly on the class, into the
        /// bucket named by the attribute's EnumName.
        /// </summary>
        protected virtual void CheckClass(XDLL dll, Type t)
        {
            foreach (EnumClassAttribute attr in t.GetCustomAttributes(typeof(EnumClassAttribute), false))
            {
                dll[attr.EnumName].Add(new AppEnum(attr.Name, t, attr.Description, attr));
            }
        }

        /// <summary>
        /// The assembly comes from asn, otherwise from the stack cache, otherwise from a file
        /// loaded from the stack's path. Visit order is preorder: if A references B and B
        /// references C, newitems becomes A, B, C.
        /// </summary>
        protected void LoadDLL(DllStack stack, AssName asn)
        {
            var name = asn.Name;
            try
            {
                if (dlls.ContainsKey(name) || Blacklist(name))
                    return;
                var ass = asn.ass;
                if (ass == null)
                {
                    ass = stack.GetAssembly(name);
                    if (ass == null)
                    {
                        string filename = asn.FilenameWithExtension();
                        ass = Assembly.LoadFrom(Path.Combine(stack.path, filename));
                        stack.AddAssembly(ass);
                    }
                }
                var dll = CreateDLL(name);
                // The module is registered before its references are walked, so a cycle back to
                // this name stops at the ContainsKey check. It stays registered even if analysis
                // fails later.
                dlls.Add(name, dll);
                stack.newitems.Add(dll);
                stack.referencestack.Push(dll);
                try
                {
                    foreach (AssemblyName x in ass.GetReferencedAssemblies())
                        LoadDLL(stack, new AssName(x));
                    CheckAssembly(dll, ass.GetTypes());
                }
                finally
                {
                    // The module is popped in finally, so the catch blocks never find it on the
                    // stack and append its name themselves, giving a trace such as
                    // App=>Lib=>Broken.
                    stack.referencestack.Pop();
                }
            }
            catch (ReflectionTypeLoadException ex)
            {
                // Enumerating a Stack starts at the top, so Reverse puts the outermost module
                // first.
                var trace = string.Join("=>", stack.referencestack.Reverse().Select(x => x.name).Append(name));
                var message = string.Format("Problem beim Analysieren von {0}\n{1}\n{2}\n{3}", name, ex.Message, trace, string.Join("\n", ex.LoaderExceptions.Select(e => e.Message).ToArray()));
                stack.AddProblem(message, ex);
            }
            catch (Exception ex)
            {
                var trace = string.Join("=>", stack.referencestack.Reverse().Select(x => x.name).Append(name));
                var message = string.Format("Problem beim Analysieren von {0}\n{1}\n{2}", name, ex.Message, trace);
                stack.AddProblem(message, ex);
            }
        }

        private void CheckAssembly(XDLL dll, System.Type[] tt)
        {
            foreach (var t in tt)
            {
                if (t.IsClass)
                    CheckClass(dll, t);
            }
        }

        /// <summary>
        /// Checks exact names first, then prefixes, both ignoring case. For example, System.Xml
        /// matches a prefix, while System alone relies on the exact list.
        /// </summary>
        protected bool Blacklist(string name)
        {
            if (blacklistequals.Contains(name))
                return true;
            for (int i = 0; i < blackliststart.Length; i++)
            {
                if (name.StartsWith(blackliststart[i], StringComparison.OrdinalIgnoreCase))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Flattens the named bucket of every registered module. Reading a bucket creates it empty
        /// when it is missing, so the key is added to each module.
        /// </summary>
        public IEnumerable<AppEnum> this[string EnumClass]
        {
            get
            {
                return dlls.Values.SelectMany(x => x[EnumClass]);
            }
        }
    }
}
