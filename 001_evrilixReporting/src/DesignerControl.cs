/*
 * Hosts the native report designer inside a Windows Forms control that is bound to a ListLabel
 * parent. Assigning ParentComponent registers the control with that parent. Once the window handle
 * exists, Handle_Created raises DesignerOpening, hands the handle to the parent and starts Design,
 * so ParentComponent and a DataSource must be set before the control is shown. Save writes the
 * workspace and, when the parent designs from AutoProjectStream, copies the temporary project and
 * printer files back into the streams. Dispose saves, deletes leftover temporary files, raises
 * DesignerClosing and releases the extension base on the parent.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using evrilix.Reporting.Design;
using evrilix.Reporting;
using LlParameter = evrilix.Reporting.Services.LlParameter;

namespace evrilix.Reporting
{
	/// <summary>
	/// A control that displays the designer inplace.
	/// </summary>
	[ToolboxItem(true), Description("A control that displays the designer inplace."),
	ToolboxBitmap(typeof(evrilix.Reporting.resfinder), "evrilix.Reporting.ListLabel.bmp"),
DesignTimeVisible(true), DesignerCategory("Component"), Designer(typeof(DesignerControlDesigner))]
	public class DesignerControl : Control
	{
		#region Constructor


		public DesignerControl()
		{
			if (this.DesignMode)
				SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
			// Opening is deferred until HandleCreated because the native designer needs this
			// control's window handle as its host.
			this.HandleCreated += new EventHandler(Handle_Created);
		}
		#endregion

		#region Events

		/// <summary>
		/// Raised before the designer is opened.
		/// </summary>
		public event EventHandler<EventArgs> DesignerOpening;
		protected virtual void OnDesignerOpening(EventArgs e)
		{
			if (DesignerOpening != null)
				DesignerOpening(this, e);
		}

		/// <summary>
		/// Raised before the designer is closed.
		/// </summary>
		public event EventHandler<EventArgs> DesignerClosing;
		protected virtual void OnDesignerClosing(EventArgs e)
		{
			if (DesignerClosing != null)
				DesignerClosing(this, e);
		}
		#endregion

		#region Properties

		/// <summary>
		/// Returns if the designer can be closed.
		/// </summary>
		public bool CanClose()
		{
			// Queries the native core directly, so ParentComponent must already be set.
			return _parentComponent.Core.LlInplaceDesignerInteraction(InplaceDesignerAction.CanClose);
		}

		/// <summary>
		/// Saves the project and printer settings back to its stream.
		/// </summary>
		public void Save()
		{
			// The workspace is saved first so that the temporary files hold the current design
			// before they are copied into the streams.
			ParentComponent.DesignerWorkspace.Save();
			if (_parentComponent.AutoProjectStream != null)
			{
				string projectFileName = _parentComponent.LastInplaceDesignerProjectFile;
				string printerSettingsFileName = _parentComponent.LastInplaceDesignerPrinterSettingsFile;
				StreamSerializationHelper.FileToStream(projectFileName, _parentComponent.AutoProjectStream, false);

				// The printer settings file is optional; when it has no name, only the project
				// stream is written.
				if (!string.IsNullOrEmpty(printerSettingsFileName))
					StreamSerializationHelper.FileToStream(printerSettingsFileName, _parentComponent.AutoPrinterSettingsStream, false);
			}
		}

		/// <summary>
		/// Saves the project, removes the temporary project files and closes the designer.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (_parentComponent != null)
				{
					// Detaches the handlers that Handle_Created forwarded to the parent's
					// InplaceDesignerClosed.
					_parentComponent.InplaceDesignerClosed -= DesignerClosing;
					if (_parentComponent.AutoProjectStream != null)
					{
						// Save must run before the deletion below, because after that the project
						// content remains only in AutoProjectStream.
						Save();
						string projectFileName = _parentComponent.LastInplaceDesignerProjectFile;
						// Example: a project file "C:\tmp\rep.lst" gives the pattern
						// "C:\tmp\rep.*", which matches every file named rep with any extension in
						// that folder; every match not ending in ".ll" (compared in lower case) is
						// deleted.
						string backupPattern = Path.ChangeExtension(projectFileName, "*");
						var files = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(backupPattern), System.IO.Path.GetFileName(backupPattern));
						foreach (var file in files)
						{
							// remove all project files exept the design file which we have just saved.
							if (File.Exists(file) && Path.GetExtension(file).ToLower() != ".ll")
								File.Delete(file);
						}

						_parentComponent.Core.IsDesigningFromStream = false;
					}
				}
				// DesignerClosing is raised even when no parent is assigned; only afterwards is
				// the parent's extension base removed.
				OnDesignerClosing(new EventArgs());
				if (_parentComponent != null)
					_parentComponent.RemoveLLXBase(true);
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Member

		ListLabel _parentComponent;

		/// <summary>
		/// Parent component for the Designer.
		/// </summary>
		[Browsable(true), Description("Parent component for the Designer.")]
		public ListLabel ParentComponent
		{
			get { return _parentComponent; }
			set
			{
				// Assigning null only clears the link; a non-null parent gets its ribbon default
				// state set to 0 and records this control as a child.
				_parentComponent = value;
				if (_parentComponent != null)
				{
					_parentComponent.Core.LlSetOption(LlOption.RibbonDefaultEnabledState, 0);
					_parentComponent.AddToChildList(this);
				}
			}
		}

		#endregion

		#region Event handler
		private void Handle_Created(object sender, EventArgs e)
		{
			if (_parentComponent != null)
			{
				// At design time nothing is opened; the control only paints a placeholder.
				if (!this.DesignMode)
				{
					OnDesignerOpening(new EventArgs());
					// Order matters here: DesignerOpening handlers run first and the parent
					// receives the host handle next. The DataSource check comes after that, so a
					// missing DataSource throws once the handle is already assigned.
					_parentComponent.InplaceDesignerHandle = Handle;
					if (_parentComponent.DataSource == null)
						throw new ListLabelException("DataSource is not assigned. DesignerControl can only work in databound mode.");
					// Adding the event field subscribes the handlers attached to DesignerClosing
					// at this moment; handlers added later are not forwarded from the parent.
					_parentComponent.InplaceDesignerClosed += this.DesignerClosing;
					_parentComponent.Design();
				}
			}
			else if (!this.DesignMode) // parent is missing
				throw new NoParentComponentException("ListLabelDesignerControl needs ParentComponent of type ListLabel.");
		}

		#region Designer methods
		protected override void OnPaint(PaintEventArgs e)
		{
			// At design time a white placeholder with a caption is drawn; at run time the native
			// designer fills the control.
			if (this.DesignMode)
			{
				e.Graphics.FillRectangle(Brushes.White, this.ClientRectangle);
				using (Font f = new Font("Arial", 12))
				e.Graphics.DrawString("Designer Control (Design Mode)", f, Brushes.Black, new PointF(this.ClientRectangle.Left + 5, this.ClientRectangle.Top + 5));
			}
			else
				base.OnPaint(e);
		}
		#endregion
		#endregion
	}
}
