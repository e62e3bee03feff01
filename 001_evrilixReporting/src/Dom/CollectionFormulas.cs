using System.Collections;
using System.CodeDom;
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="DomItem"/>.
	/// </summary>
	public class CollectionFormulas : DomCollectionBase<DomItem>
	{
		internal CollectionFormulas() : base() { }

		internal CollectionFormulas(DomItem item) : base(item) { }

		/// <summary>
		/// Adds a new formula as the first entry.
		/// </summary>
		/// <param name="value">
		/// The contents of the new element, e.g. a valid formula character string.
		/// </param>
		public void Add(string value)
		{
			DomItem item = _domItem.CreateSubobject(0, "Grouping");
			item.SetProperty("Contents", value);
			Insert(0, item);
		}

		internal override void GenerateCode(CodeMemberMethod method, string prefix, ref System.Collections.Hashtable objectNames)
		{
			for (int i = Count - 1; i >= 0; i--)
			{
				DomItem item = this[i];
				CodeExpression[] parameters = { new CodePrimitiveExpression(item.GetProperty("Contents", true)) };
				CodeMethodInvokeExpression methodInvoke = new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(prefix), "Add", parameters);
				method.Statements.Add(methodInvoke);
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomCollectionBase<DomItem> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			//This is a special case as formulas must be added at the beginning for macro dependency reasons.
			Clear();

			CollectionFormulas f = (CollectionFormulas)source;

			//Go re-verse to keep order unchanged.
			for (int i = f.Count - 1; i >= 0; i--)
			{
				try
				{
					Add(f[i].GetProperty("Contents", true));
				}
				catch (LL_Expression_Exception)
				{
					//Skip this formula
				}
			}
		}
	}
}
