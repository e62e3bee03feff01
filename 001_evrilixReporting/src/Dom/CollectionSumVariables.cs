namespace evrilix.Reporting.Dom 
{

    /// <summary>Defines a collection of SumVariable objects.
    /// </summary>
    /// <seealso cref="SumVariable"/>
    public class CollectionSumVariables : DomCollectionBase<SumVariable>
    {
        internal CollectionSumVariables() : base()
        {
        }

        internal CollectionSumVariables(DomItem item) : base(item)
        {
            this.HasDifferentSorting = true;
        }

        protected SumVariable GetVariable(string variableName)
        {
            foreach (SumVariable t in this)
            {
                if (t.Name == variableName) return t;
            }
            return null;
        }

        /// <summary>
        /// Returns the SumVariable "variableName" from the SumVariables collection.
        /// </summary>
        /// <param name="variableName">Name of the variable</param>
        public SumVariable this[string variableName]
        {
            get { return GetVariable(variableName); }
        }


        #region "Methods"
        /// <summary>
        /// Adds a new SumVariable to the collection.
        /// </summary>
        /// <returns>The new variable object</returns>
        /// <seealso cref="SumVariable"/>
        public SumVariable AddNew()
        {
            return new SumVariable(this);
        }

        /// <summary>
        /// Adds a new SumVariable to the collection.
        /// </summary>
        /// <returns>The new variable object</returns>
        /// <seealso cref="SumVariable"/>
        public SumVariable AddNew(string name, string contents)
        {
            SumVariable variable = new SumVariable(this);
            variable.Name = name;
            variable.Contents = contents;
            return variable;
        }
        #endregion
    }
}
