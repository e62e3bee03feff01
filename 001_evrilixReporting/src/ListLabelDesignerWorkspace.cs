/*
 * Exposes designer settings of a ListLabel parent. DesignerLanguages collects design LCIDs, and
 * ListLabelDesignerWorkspace forwards actions, file open and save, and option strings straight to
 * the parent's native core. Prohibited functions, read-only objects and prohibited actions are
 * only held in collections until PassProhibitions sends them to the core. AvailableFunctions and
 * GetFunctionInfo register the extension base temporarily around their native calls.
 */
using System.Collections.Specialized;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.ObjectModel;
using evrilix.Reporting;
using evrilix.Reporting.Services;

namespace evrilix.Reporting
{
	public sealed class DesignerLanguages
	{
		ListLabel _parentComponent;
		public List<int> LCIDs { get; private set; }

		internal DesignerLanguages(ListLabel parent)
		{
			_parentComponent = parent;
			LCIDs = new List<int>();
		}

		public void Add(int LCID)
		{
			// Option command doesn't work if called on an unopened handle
			_parentComponent.Core.LlLocAddDesignLCID(LCID);
			// The LCID is recorded only after the native call returns, so a call that throws
			// leaves LCIDs unchanged.
			LCIDs.Add(LCID);
		}

		/// <summary>
		/// Dynamisches Entfernen der zugefügten LCIDS
		/// </summary>
		public void Clear()
		{
			// Add(0) also appends 0 to LCIDs, and the following Clear removes it, so LCIDs ends up
			// empty.
			Add(0);				// resets the list to "default"
			LCIDs.Clear();		// also clears our internal list
		}

	}

	public class ListLabelDesignerWorkspace
	{
		ListLabel _parentComponent;
		DesignerLanguages _designerLanguages;
		List<string> _availableFunctions;

		/// <summary>
		/// These collections are handed out live by the properties below; changes reach the core
		/// only when PassProhibitions runs.
		/// </summary>
		protected StringCollection internalProhibitedFunctions = new StringCollection();
		protected StringCollection internalReadOnlyObjects = new StringCollection();
		protected Collection<LlDesignerAction> internalProhibitedActions = new Collection<LlDesignerAction>();

		internal ListLabelDesignerWorkspace(ListLabel parent)
		{
			_parentComponent = parent;
			_designerLanguages = new DesignerLanguages(_parentComponent);
		}

		public DesignerLanguages DesignerLanguages
		{
			get { return _designerLanguages; }
		}

		public void InvokeAction(LlDesignerAction action)
		{
			_parentComponent.Core.LlDesignerInvokeAction((int)action);
		}

		public void InvokeAction(int menuId)
		{
			_parentComponent.Core.LlDesignerInvokeAction(menuId);
		}

		public void Refresh()
		{
			_parentComponent.Core.LlDesignerRefreshWorkspace();
		}

		public bool Open(string projectFile, LlDesignerWorkspaceFileMode fileMode, LlDesignerWorkspaceSaveMode saveMode)
		{
			// Both enums are merged into one value by bitwise OR, so each mode contributes its own
			// bits to the single native mode argument.
			int mode = (int)fileMode | (int)saveMode;
			return _parentComponent.Core.LlDesignerFileOpen(projectFile, mode);
		}

		public void Save()
		{
			_parentComponent.Core.LlDesignerFileSave(0);
		}

		public string ProjectName
		{
			// Both get and set go to the core on every access; nothing is cached here.
			get { return _parentComponent.Core.LlDesignerGetOptionString(1); }
			set { _parentComponent.Core.LlDesignerSetOptionString(1, value); }
		}

		public string Caption
		{
			get { return _parentComponent.Core.LlDesignerGetOptionString(2); }
			set { _parentComponent.Core.LlDesignerSetOptionString(2, value); }
		}

		public StringCollection ProhibitedFunctions
		{
			get { return internalProhibitedFunctions; }
		}

		public StringCollection ReadOnlyObjects
		{
			get { return internalReadOnlyObjects; }
		}

		public Collection<LlDesignerAction> ProhibitedActions
		{
			get { return internalProhibitedActions; }
		}

		public ReadOnlyCollection<string> AvailableFunctions
		{
			get
			{
				// The list is fetched once per workspace and cached, so later changes in the core
				// are not seen; AsReadOnly wraps the cached list so callers cannot modify it.
				if (_availableFunctions == null)
				{
					// The extension base is registered only for this call and is removed in
					// finally even if the native call throws.
					_parentComponent.UpdateLLXBase(false);
					try
					{
						_availableFunctions = _parentComponent.Core.LlGetAvailableInternalFunctions();
					}
					finally
					{
						_parentComponent.RemoveLLXBase(false);
					}
				}
				return _availableFunctions.AsReadOnly();
			}
		}

		public FunctionInfo GetFunctionInfo(string functionName)
		{
			IInternalFunctionInfo info = null;
			try
			{
				// The first attempt runs without the extension base. Only LL_Parameter_Exception
				// triggers the retry, and any other exception propagates. If the retry fails too,
				// its exception propagates after the base is removed.
				info = _parentComponent.Core.LlGetInternalFunctionInfo(functionName);
			}
			catch (LL_Parameter_Exception)
			{
				// retry with the extension base registered
				_parentComponent.UpdateLLXBase(false);
				try
				{
					info = _parentComponent.Core.LlGetInternalFunctionInfo(functionName);
				}
				finally
				{
					_parentComponent.RemoveLLXBase(false);
				}
			}
			return new FunctionInfo(info);
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public void PassProhibitions()
		{
			// The lists are read through the parent's DesignerWorkspace, not through this
			// instance's own fields.
			var workspace = _parentComponent.DesignerWorkspace;
			var core = _parentComponent.Core;

			// Each non-empty list is sent as a call with string.Empty followed by one call per
			// entry; an empty list sends nothing, so the core keeps whatever it held.
			if (workspace.ProhibitedFunctions.Count != 0)
			{
				core.LlDesignerProhibitFunction(string.Empty);
				foreach (string function in workspace.ProhibitedFunctions)
					core.LlDesignerProhibitFunction(function);
			}

			if (workspace.ReadOnlyObjects.Count != 0)
			{
				core.LlDesignerProhibitEditingObject(string.Empty);
				foreach (string readOnlyObject in workspace.ReadOnlyObjects)
					core.LlDesignerProhibitEditingObject(readOnlyObject);
			}

			// Unlike the two lists above, default(LlDesignerAction) is sent on every call, even
			// when no actions are prohibited.
			core.LlDesignerProhibitAction(default(LlDesignerAction));
			if (workspace.ProhibitedActions.Count != 0)
			{
				foreach (LlDesignerAction action in workspace.ProhibitedActions)
					core.LlDesignerProhibitAction(action);
			}
		}
	}
}
