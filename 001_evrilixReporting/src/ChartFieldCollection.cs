using System;
using System.Data;
using System.Drawing;

namespace evrilix.Reporting
{   
    /// <summary>Contains all chart fields of a list.</summary>
    public class ChartFieldCollection : ElementBaseCollection
    {
        /// <summary>Initializes a new instance of the ChartFieldCollection class.</summary>
        /// <param name="ll">The parent listing project.</param>
        public ChartFieldCollection(ListLabel ll)
            : base(ll)
        {
        }

        #region Base class overrides

        /// <summary>Gets an enumerator which iterates over the ChartFieldCollection.</summary>
        /// <returns>A ChartFieldEnumerator.</returns>
        public override ElementBaseEnumerator GetEnumerator()
        {
            return new ChartFieldEnumerator(m_LL, m_Values);
        }

        /// <summary>Clears the chart fields of the assigned list.</summary>
        public override void Clear()
        {
            m_LL.Core.LlDefineChartFieldStart();
            base.Clear();
        }

        /// <summary>Defines a chart field.</summary>
        /// <param name="name">The name of the field.</param>
        /// <param name="value">The value of the field.</param>
        protected override void DefineElement(string name, string value)
        {
            DefineElement(name, value, LlFieldType.Text);
        }

        /// <summary>Defines a chart field.</summary>
        /// <param name="name">The name of the field.</param>
        /// <param name="value">The value of the field.</param>
        /// <param name="fieldType">The type of the field.</param>
        protected override void DefineElement(string name, string value, LlFieldType fieldType)
        {
            if (m_LL.Core.LlPrintIsChartFieldUsed(name))
            {
                if (fieldType == LlFieldType.Drawing)
                {
                    using (Image ii = GetImageFromBase64(value))
                    {
                        if (ii != null)
                        {
                            Add(name, ii);
                            return;
                        }
                    }
                }

                m_LL.Dictionary.Identifiers.SetupComplexIdentifier(name);
                m_LL.Core.LlDefineChartFieldExt(name, value, fieldType);
            }
        }

        /// <summary>Defines a chart field.</summary>
        /// <param name="name">The name of the field.</param>
        /// <param name="value">The value of the field.</param>
        /// <param name="fieldType">The type of the field.</param>
        protected override void DefineElement(string name, IntPtr value, LlFieldType fieldType)
        {
            throw new NotSupportedException("This data type is not supported for chartfields");
        }

        #endregion

        #region Add methods

        /// <summary>Adds an enumerable object to the list's chart fields.</summary>
        /// <param name="value">The IEnumerable object to add to the list's chart fields.</param>
        public virtual void AddFromEnumerable(System.Collections.IEnumerable value)
        {
            AddFromEnumerable((string)null, value);
        }

        /// <summary>Adds an enumerable object to the list's chart fields.</summary>
        /// <param name="value">The IEnumerable object to add to the list's chart fields.</param>
        /// <param name="designMode">Adds only a properties object to the chart fields.</param>
        public virtual void AddFromEnumerable(System.Collections.IEnumerable value, bool designMode)
        {
            AddFromEnumerable((string)null, value, designMode);
        }

        /// <summary>Adds an enumerable object to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The IEnumerable object to add to the list's chart fields.</param>
        public virtual void AddFromEnumerable(string namePrefix, System.Collections.IEnumerable value)
        {
            AddFromEnumerable(namePrefix, value, false);
        }

        /// <summary>Adds an enumerable object to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The IEnumerable object to add to the list's chart fields.</param>
        /// <param name="designMode">Adds only a properties object to the chart fields.</param>
        public virtual void AddFromEnumerable(string namePrefix, System.Collections.IEnumerable value, bool designMode)
        {
            AddFromEnumerable(namePrefix, value, designMode, LlDeclareChartRow.ForObjects);
        }

        /// <summary>Adds an enumerable object to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The IEnumerable object to add to the list's chart fields.</param>
        /// <param name="designMode">Adds only a properties object to the chart fields.</param>
        public virtual void AddFromEnumerable(string namePrefix, System.Collections.IEnumerable value, bool designMode, LlDeclareChartRow chartType)
        {
            if (namePrefix == null) namePrefix = "";
            if (namePrefix.Length > 0 && !namePrefix.EndsWith(".")) namePrefix += ".";
            foreach (object t in value)
            {
				AddFromObject(namePrefix, t);
                m_LL.Core.LlPrintDeclareChartRow(chartType);
                if (designMode) break;
            }
        }

        /// <summary>Adds data from a data table to the list's chart fields.</summary>
        /// <param name="value">The DataTable containing the values to add.</param>
        public virtual void AddFromDataTable(DataTable value)
        {
            AddFromDataTable((string)null, value);
        }

        /// <summary>Adds data from a data table to the list's chart fields.</summary>
        /// <param name="value">The DataTable containing the values to add.</param>
        /// <param name="designMode">Adds only the structure of the data table to the chart fields.</param>
        public virtual void AddFromDataTable(DataTable value, bool designMode)
        {
            AddFromDataTable((string)null, value, designMode);
        }

        /// <summary>Adds data from a data table to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The DataTable containing the values to add.</param>
        public virtual void AddFromDataTable(string namePrefix, DataTable value)
        {
            AddFromDataTable(namePrefix, value, false);
        }

        /// <summary>Adds data from a data table to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The DataTable containing the values to add.</param>
        /// <param name="designMode">Adds only the structure of the data table to the chart fields.</param>
        public virtual void AddFromDataTable(string namePrefix, DataTable value, bool designMode)
        {
            AddFromDataTable(namePrefix, value, designMode, LlDeclareChartRow.ForObjects);
        }

        /// <summary>Adds data from a data table to the list's chart fields.</summary>
        /// <param name="namePrefix">The prefix for every chart field name.</param>
        /// <param name="value">The DataTable containing the values to add.</param>
        /// <param name="designMode">Adds only the structure of the data table to the chart fields.</param>
        public virtual void AddFromDataTable(string namePrefix, DataTable value, bool designMode, LlDeclareChartRow chartType)
        {
            foreach (DataRow row in value.Rows)
            {
                AddFromDataRecord(namePrefix, row);

                m_LL.Core.LlPrintDeclareChartRow(chartType);
                if (designMode) break;
            }
        }

        #endregion
    }
}
