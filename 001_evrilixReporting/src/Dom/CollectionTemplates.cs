namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// Contains all elements of type <see cref="Template"/>.
	/// </summary>
	public class CollectionTemplates : DomCollectionBase<Template>
	{
		internal CollectionTemplates() : base() { }

		internal CollectionTemplates(DomItem item) : base(item) { }

		/// <summary>
		/// Creates and adds a <see cref="Template"/>.
		/// </summary>
		public Template AddNew() { return new Template(this); }
	}
}
