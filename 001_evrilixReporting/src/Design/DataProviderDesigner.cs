/*
 * Attaches a smart-tag action list to DataSource components in the Windows Forms designer.
 * DataProviderDesigner adds a DataProviderActionList at initialization. That list offers two
 * editable entries, connection properties and supported element types, plus a note, with labels in
 * German or English chosen by UI culture. Its properties read the DataSource directly and write
 * through the component's property descriptors.
 */
using System.ComponentModel.Design;
using System.ComponentModel;
using System;
using System.Windows.Forms.Design;
using System.Xml.Schema;
using System.Windows.Forms;
using System.Globalization;
using System.Collections.Generic;
using evrilix.Reporting.DataProviders;
using System.Drawing.Design;

namespace evrilix.Reporting.Design
{
	internal class DataProviderDesigner : ComponentDesigner
	{
		/// <summary>
		/// Registers the action list on the inherited ActionLists collection before handing the
		/// component to the base initializer.
		/// </summary>
		public override void Initialize(IComponent component)
		{
			// Get the action list collection
			var actionLists = this.ActionLists;

			// Add the newly defined action list
			actionLists.Add(new DataProviderActionList(component));

			base.Initialize(component);
		}
	}

	internal sealed class DataProviderActionList : DesignerActionList
	{
		DataSource _dataProvider;

		public DataProviderActionList(IComponent component) : base(component)
		{
			_dataProvider = component as DataSource;
			// Opens the smart-tag panel automatically as soon as this list is created.
			AutoShow = true;
		}

		/// <summary>
		/// Chooses German labels when the UI culture name starts with "de" (for example "de-AT")
		/// and English for any other culture. Each property item names a property of this class, so
		/// renaming SetDataSource or SetSupportedElements requires changing the matching string.
		/// </summary>
		public override DesignerActionItemCollection GetSortedActionItems()
		{
			// Create a new collection for the DataSource designer
			if (CultureInfo.CurrentUICulture.Name.Substring(0, 2) == "de")
			{
				return new DesignerActionItemCollection
					{
						new DesignerActionHeaderItem("Datenquellen-Eigenschaften", "Daten"),
						new DesignerActionPropertyItem("SetDataSource", "Datenquelle:", "Daten", "Setzt die Datenquelle."),
						new DesignerActionPropertyItem("SetSupportedElements", "Elemente:", "Daten", "Setzt die angebotenen Elementtypen."),
						new DesignerActionTextItem("Hinweis: um andere Datenquellen zu verwenden (XML, LINQ, List<T>...)\nerzeugen Sie einfach zur Laufzeit einen Datenprovider im Code.\n ", "Daten2"),
					};
			}
			return new DesignerActionItemCollection
				{
					new DesignerActionHeaderItem("Set data source properties", "Data"),
					new DesignerActionPropertyItem("SetDataSource", "DataSource:", "Data", "Sets the DataSource."),
					new DesignerActionPropertyItem("SetSupportedElements", "Elements:", "Data", "Sets the supported element types."),
					new DesignerActionTextItem("Note: To bind to other data sources (XML, LINQ, List<T>...)\nsimply create a data provider at runtime in your code.\n ", "Data2"),
				};
		}

		// Helper method to ease retrieving the according member from the typedescriptor
		private PropertyDescriptor GetPropertyByName(String propName)
		{
			// Writing through the descriptor rather than assigning directly lets the designer host
			// see the change for undo and code serialization. An unknown name raises
			// ArgumentException.
			PropertyDescriptor prop = TypeDescriptor.GetProperties(_dataProvider)[propName];
			if (prop == null)
				throw new ArgumentException("Matching DataSource property not found!", propName);
			return prop;
		}

		[AttributeProvider(typeof(DataSourceConnectionProperties))]
		public object SetDataSource
		{
			get
			{
				return _dataProvider.ConnectionProperties;
			}
			set
			{
				GetPropertyByName("ConnectionProperties").SetValue(_dataProvider, value);
			}
		}

		[Editor(typeof(FlagsEditor), typeof(UITypeEditor))]
		[AttributeProvider(typeof(DbConnectionElementTypes))]
		public DbConnectionElementTypes SetSupportedElements
		{
			get
			{
				return _dataProvider.SupportedElementTypes;
			}
			set
			{
				GetPropertyByName("SupportedElementTypes").SetValue(_dataProvider, value);
			}
		}
	}
}
