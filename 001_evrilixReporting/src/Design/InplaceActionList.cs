/*
 * Supplies designer smart tags for the RTF and preview controls. Each control designer builds its
 * action list collection lazily on first access and returns that same cached collection
 * afterwards. The RTF action list exposes ParentComponent and TextMode, whose accessors pass
 * straight through to the control.
 */
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing.Design;

namespace evrilix.Reporting.Design
{
	public class ListLabelRTFControlDesigner : ControlDesigner
	{
		DesignerActionListCollection actionLists;

		public override DesignerActionListCollection ActionLists
		{
			get
			{
				// Created once per designer instance, so repeated reads by the designer do not add
				// the action list again.
				if (actionLists == null)
				{
					actionLists = new DesignerActionListCollection();
					actionLists.Add(new ListLabelRTFControlActionList(Component));
				}

				// Add actionlists
				return actionLists;
			}
		}
	}

	public class ListLabelRTFControlActionList : DesignerActionList
	{
		private ListLabelRTFControl classLib;

		public ListLabelRTFControlActionList(IComponent component)
			: base(component)
		{
			classLib = component as ListLabelRTFControl;
		}

		public override DesignerActionItemCollection GetSortedActionItems()
		{
			DesignerActionItemCollection actionItems = new DesignerActionItemCollection();

			// The header has no category, while both property items share the "Properties"
			// category. Their first argument must match a property name of this class.
			actionItems.Add(new DesignerActionHeaderItem("Select RTF-Control properties"));
			actionItems.Add(new DesignerActionPropertyItem("ParentComponent", "ParentComponent:", "Properties", "Parent component for the editor."));
			actionItems.Add(new DesignerActionPropertyItem("TextMode", "TextMode:", "Properties", "Text mode for content property. Set to Plain for Plain text, RTF otherwise."));

			return actionItems;
		}

		public ListLabel ParentComponent
		{
			get { return classLib.ParentComponent; }
			set { classLib.ParentComponent = value; }
		}

		public LlRTFTextMode TextMode
		{
			get { return classLib.TextMode; }
			set { classLib.TextMode = value; }
		}
	}

	public class ListLabelPreviewControlDesigner : ControlDesigner
	{
		DesignerActionListCollection actionLists;

		public override DesignerActionListCollection ActionLists
		{
			get
			{
				if (actionLists == null)
				{
					actionLists = new DesignerActionListCollection();
					actionLists.Add(new ListLabelPreviewControlActionList(Component));
				}

				// Add actionlists
				return actionLists;
			}
		}
	}
}
