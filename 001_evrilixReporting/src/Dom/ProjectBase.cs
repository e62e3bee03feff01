/*
 * Wraps a reporting project in the object model. A ProjectBase subclass fixes the project kind.
 * Open asks the parent's core to open a file and then binds this object's handle to the job's
 * current project, and Close releases it. GetProjectFromJob binds to a project the job already has
 * open without opening it, so Close on that object only clears the handle.
 */
namespace evrilix.Reporting.Dom
{
    using System;

    /// <summary>Base of the project kinds: opens, edits and saves a project through the object model.</summary>
    public abstract class ProjectBase : DomItem, IDisposable
    {
        /// <summary>
        /// The project kind is read only by Open, where it is passed to LlProjectOpen.
        /// </summary>
        private readonly LlProject _projectType;
        /// <summary>
        /// Set only by Open, so Close calls LlProjectClose only for a project this object opened
        /// itself, not for one bound through GetFromParent.
        /// </summary>
        private bool _opened;

        protected ProjectBase(ListLabel parent, LlProject projectType)
        {
            SetParentComponent(parent);
            _projectType = projectType;
        }

        /// <summary>The project that the parent's job has open (e.g. in a designer event).</summary>
        public static ProjectBase GetProjectFromJob(ListLabel parent)
        {
            // Always builds a ProjectList, whatever the open project's kind, since the kind
            // matters only to Open.
            ProjectBase project = new ProjectList(parent);
            project.GetFromParent();
            return project;
        }

        /// <summary>Binds this object to the project that the parent's job has open.</summary>
        public void GetFromParent()
        {
            domHandle = GetParentComponent().Core.LlDomGetProject();
        }

        public void Open(string file, LlDomFileMode fileMode, LlDomAccessMode accessMode, bool ignoreErrors = false)
        {
            // Combines the modes into one flag value: file mode in the low bits, ReadWrite as
            // 0x100, and ignoreErrors as 0x10000000. For example, OpenOrCreate with ReadWrite and
            // no ignoreErrors gives 0x101.
            GetParentComponent().Core.LlProjectOpen(_projectType, file, (int)fileMode | (int)accessMode | (ignoreErrors ? 0x10000000 : 0));
            _opened = true;
            // Rebinds after opening so that domHandle refers to the project that was just opened.
            GetFromParent();
        }

        public void Open(string file, LlDomFileMode fileMode) { Open(file, fileMode, LlDomAccessMode.ReadWrite); }

        public void Save(string file) { GetParentComponent().Core.LlProjectSave(file); }

        public void Save() { Save(null); }

        public void Close()
        {
            if (_opened) { GetParentComponent().Core.LlProjectClose(); _opened = false; }
            // Cleared even when nothing was opened, so the object no longer points at the job's
            // project.
            domHandle = IntPtr.Zero;
        }

        public void Dispose() { Close(); }

        /// <summary>
        /// Each of these getters builds and initializes a new collection on every access, so keep
        /// the result in a local when using it repeatedly.
        /// </summary>
        public CollectionObjectBases Objects { get { var c = new CollectionObjectBases(GetObject("Objects")); c.InitializeList(); return c; } }
        public CollectionRegions Regions { get { var c = new CollectionRegions(GetObject("Regions")); c.InitializeList(); return c; } }
        public CollectionProjectParameters ProjectParameters { get { var c = new CollectionProjectParameters(GetObject("ProjectParameters")); c.InitializeList(); return c; } }
        public CollectionLayers Layers { get { var c = new CollectionLayers(GetObject("Layers")); c.InitializeList(); return c; } }
        public CollectionSumVariables SumVariables { get { var c = new CollectionSumVariables(GetObject("SumVariables")); c.InitializeList(); return c; } }
        public CollectionUserVariables UserVariables { get { var c = new CollectionUserVariables(GetObject("UserVariables")); c.InitializeList(); return c; } }
        public CollectionReportParameters ReportParameters { get { var c = new CollectionReportParameters(GetObject("ReportParameters")); c.InitializeList(); return c; } }
    }

    public class ProjectList : ProjectBase { public ProjectList(ListLabel parent) : base(parent, LlProject.List) { } }
    public class ProjectLabel : ProjectBase { public ProjectLabel(ListLabel parent) : base(parent, LlProject.Label) { } }
    public class ProjectCard : ProjectBase { public ProjectCard(ListLabel parent) : base(parent, LlProject.Card) { } }
    public class ProjectIndex : ProjectBase { public ProjectIndex(ListLabel parent) : base(parent, LlProject.Index) { } }
    public class ProjectReverseSide : ProjectBase { public ProjectReverseSide(ListLabel parent) : base(parent, LlProject.ReverseSide) { } }
    public class ProjectTableOfContents : ProjectBase { public ProjectTableOfContents(ListLabel parent) : base(parent, LlProject.TableOfContents) { } }

    public enum LlDomFileMode { Open = 0x0, OpenOrCreate = 0x1, Create = 0x2 }
    public enum LlDomAccessMode { ReadOnly = 0x0, ReadWrite = 0x100 }
}
