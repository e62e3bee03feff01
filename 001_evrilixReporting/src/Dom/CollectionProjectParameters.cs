using System.CodeDom;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="ProjectParameter"/>.
	/// </summary>
	public class CollectionProjectParameters : DomCollectionBase<ProjectParameter>
	{
		internal CollectionProjectParameters() { }

		internal CollectionProjectParameters(DomItem item) : base(item)
		{
		}

		internal override void InitializeList()
		{
			Clear();

			if (DomItem.IsGhostMode)
			{
				for (int i = 0; i < DomItem.GhostModeCollectionMap.Count; i++)
				{
					Insert(i, new ProjectParameter(this, DomItem.GhostModeCollectionMap[i], DomItem.GhostModeCollectionMap[i].GetProperty("Name", true)));
				}
			}
			else
			{
				for (int i = 0; i < DomItem.ItemCount; i++)
				{
					Insert(i, new ProjectParameter(this, DomItem[i], DomItem[i].GetProperty("Name", true)));
				}
			}

		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<ProjectParameter> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			//First fill up built-in project parameters before the rest. Otherwise in some cases an error could be thrown because of use
			//of LL.MultiPassCount inside a formula that is a contents of another project parameter

			ProjectParameter parameter = ((CollectionProjectParameters)source)[LlProjectParameter.MultiPassCount];
			if (parameter != null)
				this[LlProjectParameter.MultiPassCount].Contents = parameter.Contents;

			parameter = ((CollectionProjectParameters)source)[LlProjectParameter.LabelCopyCount];
			if (parameter != null)
				this[LlProjectParameter.LabelCopyCount].Contents = parameter.Contents;

			parameter = ((CollectionProjectParameters)source)[LlProjectParameter.IssueCount];
			if (parameter != null)
				this[LlProjectParameter.IssueCount].Contents = parameter.Contents;

			foreach (ProjectParameter item in source)
			{
				//These project parameters have been handled already, go on
				if (item.Name == "LL.MultiPassCount" || item.Name == "LL.LabelCopyCount" || item.Name == "LL.IssueCount")
					continue;

				this[item.Name].Contents = item.Contents;
			}
		}

		public ProjectParameter this[string itemName]
		{
			get
			{
				return GetItem(itemName);
			}
		}

		/// <summary>
		/// Return the project parameters defined by the system.
		/// </summary>
		/// <param name="parameter">One of the values defined in enum <see href="LlProjectParameter"/></param>
		/// <returns>The <see cref="ProjectParameter"/> defined by the system.</returns>
		public ProjectParameter this[LlProjectParameter parameter]
		{
			get
			{
				return GetItem(ProjectParameters.ProjectParameterEnum.GetString(parameter));
			}
		}


		private ProjectParameter GetItem(string itemName)
		{
			foreach (ProjectParameter item in this)
			{
				if (item.Name == itemName)
					return item;
			}
			return null;
		}
	}
}
