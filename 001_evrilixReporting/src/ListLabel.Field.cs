namespace evrilix.Reporting
{
    /// <summary>
    ///     This is a class combining all <c>Field</c> objects.
    ///     Provides access to the list of expressions defined in a Report Object
    /// </summary>
    public class FieldCollection : ElementBaseCollection
    {
        #region Constructors and Destructors

        /// <summary>
        ///     Initializes a new instance of the
        ///     <see cref="FieldCollection"/> class. Initializes the
        ///     collection of all fields for the specified list &amp; label object.
        /// </summary>
        /// <param name="ll">
        ///     The ll.
        /// </param>
        public FieldCollection(ListLabel ll)
            : base(ll)
        {
        }

        /// <summary>
        ///     Returns an <see cref="FieldEnumerator"/>
        ///     implementation.
        /// </summary>
        /// <returns>
        ///     a fields enumerator
        /// </returns>
        public override ElementBaseEnumerator GetEnumerator()
        {
            return new FieldEnumerator(m_LL, m_Values);
        }

        /// <summary>
        ///     Deletes all stored expressions.
        /// </summary>
        public override void Clear()
        {
            // Erase all expressions:
            m_LL.Core.LlDefineFieldStart();
            base.Clear();
        }

        /// <summary>
        ///     Defines a field as a text field.
        /// </summary>
        /// <param name="name">Name of the field</param>
        /// <param name="value">Value or expression</param>
        protected override void DefineElement(string name, string value)
        {
            DefineElement(name, value, LlFieldType.Text);
        }

        /// <summary>
        ///     Calls LlDefineFieldExt and allows you to define the type of the
        ///     field. The field is only defined if it is used in the project.
        /// </summary>
        /// <param name="name">
        ///     Name of the field
        /// </param>
        /// <param name="value">
        ///     Value or expression
        /// </param>
        /// <param name="fieldType">
        ///     the field type
        /// </param>
        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsFieldUsed(name))
            {
                if (fieldType == LlFieldType.Drawing)
                {
                    using (var image = GetImageFromBase64(value))
                    {
                        if (image != null)
                        {
                            Add(name, image);
                            return;
                        }
                    }
                }

                m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);

                m_LL.Core.LlDefineFieldExt(name, value, fieldType);
            }
        }

        /// <summary>
        ///     Defines a field with a handle value.
        /// </summary>
        /// <param name="name">
        ///     The name.
        /// </param>
        /// <param name="value">
        ///     The value.
        /// </param>
        /// <param name="fieldType">
        ///     The field type.
        /// </param>
        protected override void DefineElement(string name, nint value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsFieldUsed(name))
            {
                m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);

                m_LL.Core.LlDefineFieldExtHandle(name, value, fieldType);
            }
        }

        #endregion
    }

    /// <summary>
    ///     This class defines a simple enumerator that will allow users to
    ///     enumerate all of the <c>Field</c> objects that have been defined in the
    ///     <c>ReportObject</c>.
    /// </summary>
    /// <remarks>
    ///     This class derives from the <c>ElementBaseEnumerator</c> class
    /// </remarks>
    public class FieldEnumerator : ElementBaseEnumerator
    {
        #region Constructors and Destructors

        /// <summary>
        ///     Constructor for <c>FieldEnumerator.</c>
        /// </summary>
        /// <param name="ll">
        ///     <see cref="ListLabel" /> object.
        /// </param>
        /// <param name="values">
        ///     value list.
        /// </param>
        internal FieldEnumerator(ListLabel ll, System.Collections.IDictionary values)
            : base(ll, values)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        ///     Returns the current element of the enumerator as a <c>Field</c>.
        /// </summary>
        public override Element Current
        {
            get
            {
                // Wrap the current element as a field
                return new Field(m_LL, Name, Value);
            }
        }

        #endregion
    }

    /// <summary>
    ///     This is the field class. It allows you to modify the class into a
    ///     defined field or replace the defined field's value. In addition, you can
    ///     check whether the specified field has been used.
    /// </summary>
    /// <remarks>
    ///     This class derives from the <c>Element</c> class. Accessors are
    ///     provided in the base class.
    /// </remarks>
    public class Field : Element
    {
        #region Constructors and Destructors

        /// <summary>
        ///     The <c>Field</c> constructor. All <c>Field</c> objects should be
        ///     created using the <c>FieldCollection.Add</c> method.
        /// </summary>
        /// <param name="ll">
        ///     The ll.
        /// </param>
        /// <param name="name">
        ///     Name of the field to be defined.
        /// </param>
        /// <param name="value">
        ///     Value of the field. It is a string by default and assumed to be a
        ///     text field.
        /// </param>
        internal Field(ListLabel ll, string name, object value)
            : base(ll, name, value)
        {
        }

        #endregion

        #region Public Methods

        /// <summary>
        ///     This method checks to see if the field has been used in a report.
        ///     If the field has been used this function will return true. If the
        ///     field has never been used this function will return false.
        /// </summary>
        /// <returns>
        ///     <c>true</c> when the field is used; otherwise <c>false</c>
        /// </returns>
        public override bool IsUsed()
        {
            return m_LL.Core.LlPrintIsFieldUsed(m_Name);
        }

        #endregion
    }
}
