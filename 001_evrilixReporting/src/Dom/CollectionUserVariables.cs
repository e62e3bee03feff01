namespace evrilix.Reporting.Dom 
{
    /// <summary>Defines a collection of UserVariable objects.
    /// </summary>
    /// <seealso cref="UserVariable"/>
    public class CollectionUserVariables : DomCollectionBase<UserVariable>
    {
        internal CollectionUserVariables() : base()
        {
        }

        internal CollectionUserVariables(DomItem item) : base(item)
        {
            this.HasDifferentSorting = true;
        }

        protected UserVariable GetVariable(string variableName)
        {
            foreach (UserVariable t in this)
            {
                if (t.Name == variableName) return t;
            }
            return null;
        }

        /// <summary>
        /// Returns the UserVariable "variableName" from the UserVariables collection.
        /// </summary>
        /// <param name="variableName">Name of the variable</param>
        public UserVariable this[string variableName]
        {
            get { return GetVariable(variableName); }
        }

        #region "Methods"
        /// <summary>
        /// Adds a new UserVariable to the collection.
        /// </summary>
        /// <returns>The new variable object</returns>
        /// <seealso cref="UserVariable"/>
        public UserVariable AddNew()
        {
            return new UserVariable(this);
        }

        /// <summary>
        /// Adds a new UserVariable to the collection.
        /// </summary>
        /// <returns>The new variable object</returns>
        /// <seealso cref="UserVariable"/>
        public UserVariable AddNew(string name, string contents)
        {
            UserVariable variable = new UserVariable(this);
            variable.Name = name;
            variable.Contents = contents;
            return variable;
        }
        #endregion
    }
}
