/*
 * Designer for the ListLabel component. It attaches the data-source action list and, in design
 * mode, may show an info dialog on a background thread.
 */
using System.ComponentModel;
using System.ComponentModel.Design;

namespace evrilix.Reporting.Design
{
	internal class ListLabelDesigner : ComponentDesigner
	{
		protected override void PostFilterEvents(System.Collections.IDictionary events)
		{
			base.PostFilterEvents(events);
		}

		public override void Initialize(IComponent component)
		{
			// Get the action list collection
			var actionLists = this.ActionLists;

			// Add the newly defined action list
			actionLists.Add(new ListLabelChooseDataSourceActionList(component));

			// The flag lives under a per-user registry key that is created if missing. An absent
			// value defaults to 1, which converts to true and shows the dialog.
			if (component.Site.DesignMode && System.Convert.ToBoolean(Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\\evrilix\\List & Label\\.NET Component").GetValue("ListLabelShowInfoDialog", 0x01)))
			{
				System.Threading.Thread showDialog = new System.Threading.Thread(ShowInfoDialog);
				showDialog.Start();
			}

			base.Initialize(component);
		}

		/// <summary>
		/// Static, so while one dialog is open, designers initialized meanwhile skip showing
		/// another.
		/// </summary>
		static bool _dialogIsShown = false;
		void ShowInfoDialog()
		{
			if (!_dialogIsShown)
			{
				_dialogIsShown = true;
				using (var infoDialog = new UIDesignerHelpForm("ListLabelShowInfoDialog"))
				{
					infoDialog.ShowDialog();
				}
				_dialogIsShown = false;
			}
		}
	}
}
