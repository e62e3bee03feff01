namespace evrilix.Reporting.Design
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Drawing.Design;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;
    using evrilix.Reporting.DataProviders;

    // Visual Studio design-time helpers (Windows Forms designer only).

    /// <summary>Designer of the inplace designer control.</summary>
    public class DesignerControlDesigner : ControlDesigner { }

    /// <summary>Editor that offers the tables of the data source as DataMember.</summary>
    public class DataMemberEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.None; }
    }

    /// <summary>Editor that picks a project file.</summary>
    public class ProjectFileEditor : FileNameEditor { }

    /// <summary>Editor of flag enums.</summary>
    public class FlagsEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) { return UITypeEditorEditStyle.None; }
    }

    /// <summary>Component that holds a database connection as a data source at design time.</summary>
    public class DataSource : Component
    {
        public DataSourceConnectionProperties ConnectionProperties { get; set; }
        public DbConnectionElementTypes SupportedElementTypes { get; set; }
    }

    /// <summary>Connection properties of a design-time data source.</summary>
    public class DataSourceConnectionProperties
    {
        public string ConnectionString { get; set; }
        public string ProviderName { get; set; }
    }

    /// <summary>RTF editing control bound to a ListLabel component.</summary>
    public class ListLabelRTFControl : Control
    {
        public ListLabel ParentComponent { get; set; }
        public LlRTFTextMode TextMode { get; set; }
    }

    /// <summary>Smart-tag actions of the preview control.</summary>
    public class ListLabelPreviewControlActionList : DesignerActionList
    {
        public ListLabelPreviewControlActionList(IComponent component) : base(component) { }
    }

    /// <summary>Information dialog of the designer component.</summary>
    public class UIDesignerHelpForm : Form
    {
        public UIDesignerHelpForm(string topic) { Text = topic; }
    }
}
