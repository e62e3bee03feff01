/*
 * Builds the smart-tag panel for the ListLabel component at design time. GetSortedActionItems
 * lists data-binding entries, a command that opens the report designer, and the Auto* printing
 * options, in German or English by UI culture. Every Set* property reads the matching ListLabel
 * property directly and writes through its property descriptor via GetPropertyByName. Assigning a
 * BindingSource as data source unwraps it. For a typed DataSet it also gathers one table adapter
 * per table onto the form's container and hands them to ListLabel's TableAdapters property.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Globalization;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace evrilix.Reporting.Design
{
	internal sealed class ListLabelChooseDataSourceActionList : DesignerActionList
	{
		private ListLabel listlabelInstance;

		public ListLabelChooseDataSourceActionList(IComponent component) : base(component)
		{
			this.listlabelInstance = component as ListLabel;
			// Lets the smart-tag panel open by itself as soon as this list is created.
			AutoShow = true;
		}

		/// <summary>
		/// A UI culture whose name starts with "de" gets the German labels, any other gets the
		/// English ones. Both lists must keep the same property and method names, since each item
		/// binds to a member of this class by its string name, e.g. "Design" to the Design method.
		/// </summary>
		public override DesignerActionItemCollection GetSortedActionItems()
		{
			// Create a new collection for the ListLabel designer
			if (CultureInfo.CurrentUICulture.Name.Substring(0, 2) == "de")
			{
				return new DesignerActionItemCollection
					{
						new DesignerActionHeaderItem("Datenbindungseigenschaften", "Daten"),
						new DesignerActionPropertyItem("SetDataSource", "Datenquelle:", "Daten", "Setzt die Datenquelle."),
						new DesignerActionPropertyItem("SetDataMember", "Tabelle:", "Daten", "Setzt den Namen der Liste oder Tabelle in der Datenquelle, für die List & Label Daten anzeigt."),
						new DesignerActionMethodItem(this, "Design", "Berichtsdesigner öffnen..."),

						new DesignerActionPropertyItem("SetAutoProjectType", "Projekttyp:", "Options", "Setzt den Projekttypen."),
						new DesignerActionPropertyItem("SetAutoDesignerFile", "Projektdatei:", "Options", "Setzt den Dateinamen der Projektdatei."),
						new DesignerActionPropertyItem("SetAutoDestination", "Druckziel:", "Options", "Setzt das Ausgabeziel für den Druck."),
						new DesignerActionPropertyItem("SetAutoMasterMode", "Master-Daten als Variablen", "Options", "Bestimmt ob die Master-Daten als Variablen übergeben werden sollen."),
						new DesignerActionPropertyItem("SetAutoShowSelectFile", "Dateiauswahl anzeigen", "Options", "Bestimmt ob ein Dateiauswahldialog angezeigt werden soll."),
						new DesignerActionPropertyItem("SetAutoShowPrintOptions", "Druckoptionen anzeigen", "Options", "Bestimmt ob ein Druckdialog angezeigt werden soll."),
						new DesignerActionPropertyItem("SetAutoDesignerPreview", "Designer-Vorschau unterstützen", "Options", "Bestimmt ob die Druckvorschau im Designer unterstützt werden soll."),
						new DesignerActionTextItem("Hinweis: viele andere Datenquellen\n(XML, LINQ, List<T>...) stehen im DataProviders\nNamespace zur Verfügung und können zur\nLaufzeit zugewiesen werden.", "Data"),
					};
			}
			return new DesignerActionItemCollection
				{
					new DesignerActionHeaderItem("Set databinding properties", "Data"),
					new DesignerActionPropertyItem("SetDataSource", "DataSource:", "Data", "Sets the data source."),
					new DesignerActionPropertyItem("SetDataMember", "DataMember:", "Data", "Sets the data member."),
					new DesignerActionMethodItem(this, "Design", "Open Report Designer..."),

					new DesignerActionPropertyItem("SetAutoProjectType", "Project type:", "Options", "Sets the project type."),
					new DesignerActionPropertyItem("SetAutoDesignerFile", "Project file:", "Options", "Sets the project file name."),
					new DesignerActionPropertyItem("SetAutoDestination", "Destination:", "Options", "Sets the printing target."),
					new DesignerActionPropertyItem("SetAutoMasterMode", "Add master data as variables", "Options", "Sets if master data should be passed as variables."),
					new DesignerActionPropertyItem("SetAutoShowSelectFile", "Show file select dialog", "Options", "Selects if a file dialog should be displayed."),
					new DesignerActionPropertyItem("SetAutoShowPrintOptions", "Show print options dialog", "Options", "Selects if a print options dialog should be displayed."),
					new DesignerActionPropertyItem("SetAutoDesignerPreview", "Support designer preview", "Options", "Sets if the Designer should support direct preview capabilities."),
					new DesignerActionTextItem("Note: There are many more DataSource options\n(XML, LINQ, List<T>...) in the DataProviders\nnamespace. These can easily be assigned at\nruntime.", "Data"),
				};
		}

		// Helper method to ease retrieving the according member from the typedescriptor
		private PropertyDescriptor GetPropertyByName(String propName)
		{
			// Using the descriptor's SetValue instead of plain assignment routes each edit through
			// the designer's change notifications, which undo and code serialization depend on. A
			// misspelled name throws ArgumentException carrying that name.
			PropertyDescriptor prop = TypeDescriptor.GetProperties(listlabelInstance)[propName];
			if (prop == null)
				throw new ArgumentException("Matching ListLabel property not found!", propName);
			return prop;
		}

		// Actual action items for the Action list
		public void Design()
		{
			// Without a data provider the report designer is not opened. The user only gets a
			// localized hint to bind a DataSource component first.
			if (listlabelInstance.GetDataProvider() == null)
			{
				if (CultureInfo.CurrentUICulture.Name.Substring(0, 2) == "de")
					MessageBox.Show("Bitte binden Sie die Komponente zunächst an eine DataSource-Instanz. Sie finden diese Komponente direkt bei der ListLabel-Komponente in der Toolbox. Alternativ können Sie zur Laufzeit einen Datenprovider erstellen und die Design-Methode des ListLabel-Objekts aufrufen.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information);
				else
					MessageBox.Show("Please bind the component to a DataSource instance first. This component can be found in the toolbox, right besides the ListLabel component. Alternatively, create a data provider and call the Design method of the ListLabel object at runtime.", "Hint", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
			{
				try
				{
					// A ListLabelException from the designer call is shown as an information box
					// instead of reaching the IDE. Other exception types are not caught here.
					listlabelInstance.Design();
				}
				catch (ListLabelException ex)
				{
					MessageBox.Show(ex.Message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
		}

		[AttributeProvider(typeof(IListSource))]
		public object SetDataSource
		{
			get
			{
				return listlabelInstance.DataSource;
			}
			set
			{
				try
				{
					// A BindingSource is unwrapped: ListLabel receives the object the
					// BindingSource points to, not the BindingSource itself.
					if (value is BindingSource)
					{
						GetPropertyByName("DataSource").SetValue(listlabelInstance, value != null ? (value as BindingSource).DataSource : value);
						var type = (value as BindingSource).DataSource.GetType();
						// Detects a generated typed DataSet. The type name must end in "DataSet"
						// but the type must not be the plain System.Data.DataSet, so
						// "NorthwindDataSet" passes and System.Data.DataSet is skipped.
						if (type.Name.EndsWith("DataSet") && type.FullName != "System.Data.DataSet")
						{
							List<Component> tadapters = new List<Component>();
							// A new list is assigned to TableAdapters on each typed-DataSet
							// assignment, before the loop below adds the adapters to it.
							GetPropertyByName("TableAdapters").SetValue(listlabelInstance, tadapters);
							foreach (object comp in (value as BindingSource).Container.Components)
							{
								// Only a component whose type is exactly Form matches; a derived
								// form type does not, and if none matches no adapters are
								// collected. The loop stops after the first match.
								if (comp.GetType() == typeof(System.Windows.Forms.Form))
								{
									var tables = ((value as BindingSource).DataSource as System.Data.DataSet).Tables;
									var tadapterNS = type.Namespace;
									var tableAdapterClass = type.Name.Replace("DataSet", "");
									foreach (System.Data.DataTable t in tables)
									{
										// Builds the generated adapter type name from the DataSet
										// type. For MyApp.NorthwindDataSet and table "Order
										// Details" it looks up
										// MyApp.NorthwindDataSetTableAdapters.Order_DetailsTableAdapter
										// in the DataSet's assembly. When that type is absent,
										// GetType returns null, CreateInstance then throws, and
										// the outer catch logs it.
										Type tadapterType = type.Assembly.GetType(string.Format("{0}.{1}DataSetTableAdapters.{2}TableAdapter", tadapterNS, tableAdapterClass, t.TableName.Replace(" ", "_")));
										var newTableAdapter = new object();
										var reuseComponent = false;
										// Reuses an adapter component of that exact type already
										// in the container, so reassigning the data source does
										// not create a second instance.
										foreach (object compo in (value as BindingSource).Container.Components)
										{
											if (compo.GetType() == tadapterType)
											{
												newTableAdapter = compo;
												reuseComponent = true;
												break;
											}
										}
										if (!reuseComponent)
										{
											newTableAdapter = Activator.CreateInstance(tadapterType);
										}
										(comp as System.Windows.Forms.Form).Container.Add(newTableAdapter as System.ComponentModel.Component);
										tadapters.Add(newTableAdapter as System.ComponentModel.Component);
									}
									break;
								}
							}
						}
					}
					else
					{
						// Any other value, including null, is passed to ListLabel unchanged.
						GetPropertyByName("DataSource").SetValue(listlabelInstance, value);
					}
				}
				catch (Exception ex)
				{
					// Any failure during assignment is logged and swallowed, so the property grid
					// shows no error. The DataSource may already be set even if adapter collection
					// failed.
					LoggingHelper.LogExceptionDetails(ex, null);
				}
			}
		}

		[Editor(typeof(DataMemberEditor), typeof(UITypeEditor))]
		[AttributeProvider(typeof(string))]
		public string SetDataMember
		{
			get
			{
				return listlabelInstance.DataMember;
			}
			set
			{
				GetPropertyByName("DataMember").SetValue(listlabelInstance, value);
			}
		}

		[AttributeProvider(typeof(LlProject))]
		public LlProject SetAutoProjectType
		{
			get
			{
				return listlabelInstance.AutoProjectType;
			}
			set
			{
				GetPropertyByName("AutoProjectType").SetValue(listlabelInstance, value);
			}
		}

		[AttributeProvider(typeof(LlPrintMode))]
		public LlPrintMode SetAutoDestination
		{
			get
			{
				return listlabelInstance.AutoDestination;
			}
			set
			{
				GetPropertyByName("AutoDestination").SetValue(listlabelInstance, value);
			}
		}

		/// <summary>
		/// Edits the AutoProjectFile property of ListLabel, with ProjectFileEditor as its value
		/// editor.
		/// </summary>
		[Editor(typeof(ProjectFileEditor), typeof(UITypeEditor))]
		[AttributeProvider(typeof(String))]
		public string SetAutoDesignerFile
		{
			get
			{
				return listlabelInstance.AutoProjectFile;
			}
			set
			{
				GetPropertyByName("AutoProjectFile").SetValue(listlabelInstance, value);
			}
		}

		[AttributeProvider(typeof(bool))]
		public bool SetAutoMasterMode
		{
			get
			{
				// Shown as a check box: true only when AutoMasterMode is AsVariables, so any other
				// mode reads as false.
				return listlabelInstance.AutoMasterMode == LlAutoMasterMode.AsVariables;
			}
			set
			{
				// Unchecking writes AsFields, so a mode other than AsVariables or AsFields cannot
				// be set from this panel.
				GetPropertyByName("AutoMasterMode").SetValue(listlabelInstance, value ? LlAutoMasterMode.AsVariables : LlAutoMasterMode.AsFields);
			}
		}

		[AttributeProvider(typeof(bool))]
		public bool SetAutoShowSelectFile
		{
			get
			{
				return listlabelInstance.AutoShowSelectFile;
			}
			set
			{
				GetPropertyByName("AutoShowSelectFile").SetValue(listlabelInstance, value);
			}
		}

		[AttributeProvider(typeof(bool))]
		public bool SetAutoShowPrintOptions
		{
			get
			{
				return listlabelInstance.AutoShowPrintOptions;
			}
			set
			{
				GetPropertyByName("AutoShowPrintOptions").SetValue(listlabelInstance, value);
			}
		}

		[AttributeProvider(typeof(bool))]
		public bool SetAutoDesignerPreview
		{
			get
			{
				return listlabelInstance.AutoDesignerPreview;
			}
			set
			{
				GetPropertyByName("AutoDesignerPreview").SetValue(listlabelInstance, value);
			}
		}
	}
}
