/*
 * Turns one native cell into a typed column value. The cell type and number format decide the .NET
 * data type and field type, and the raw string content is then converted to match. Numeric cells,
 * and untyped cells with a nonzero format, get their types from the format through SetTypes. When
 * a conversion fails in an expected way, the original text is kept instead, or null if that text
 * is empty.
 */
using System;
using System.Globalization;

namespace evrilix.Reporting.DataProviders
{
  class XlsTableColumn : ITableColumn
	{
		public string ColumnName { get; private set; }

    public Type DataType { get; private set; }

    public object Content { get; private set; }

    public LlFieldType FieldType { get; private set; }

    public XlsTableColumn(string columnName, CellType cellType, object content, NumFormat format)
		{
			ColumnName = columnName;
      switch (cellType)
      {
        case CellType.CELLTYPE_NUMBER:
          SetTypes(format);
          break;
        case CellType.CELLTYPE_STRING:
          DataType = typeof(string);
          FieldType = LlFieldType.Text;
          break;
        case CellType.CELLTYPE_BOOLEAN:
          DataType = typeof(bool);
          FieldType = LlFieldType.Boolean;
          break;
        default:
          // Any other cell type with format code 0 becomes an Unknown field of type string. The
          // second switch has no Unknown case, so Content stays null.
          if((int)format == 0)
          {
            FieldType = LlFieldType.Unknown;
            DataType = typeof(string);
          }
          else
          SetTypes(format);
          break;

      }
      switch(FieldType)
      {
        case LlFieldType.Numeric:
            try
            {
              // Parsing uses the invariant culture, so "3.5" gives 3.5 under any current culture,
              // while "abc" throws FormatException and is kept as text.
              Content = Convert.ToDouble(content, CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
              // Only cast and format failures fall back to text, and any other exception
              // propagates to the caller.
              if (ex is InvalidCastException || ex is FormatException)
              {
                Content = content.ToString();
                if(string.IsNullOrEmpty(Content as string))
                  Content = null;
              }
              else
                throw;
            }
            break;
        case LlFieldType.Date:
          try
          {
            // With this format the number counts elapsed days from DateTime.MinValue, so 1.5
            // becomes 2 January 0001 at 12:00. Other date formats use OLE Automation dates, where
            // 1.5 is 31 December 1899 at 12:00.
            if (format == NumFormat.NUMFORMAT_CUSTOM_H0MMSS)
            {
              DateTime referenceTime = DateTime.MinValue;
              Content = referenceTime.AddDays(Convert.ToDouble(content, CultureInfo.InvariantCulture));
            }
              else
            Content = DateTime.FromOADate(Convert.ToDouble(content, CultureInfo.InvariantCulture));
          }
          catch(Exception ex)
          {
            // ArgumentException is caught as well, because FromOADate rejects values outside its
            // range and AddDays throws ArgumentOutOfRangeException, which derives from it.
            if (ex is InvalidCastException || ex is FormatException  || ex is ArgumentException)
            {
              Content = content.ToString();
              if (string.IsNullOrEmpty(Content as string))
                Content = null;
            }
            else
              throw;
          }
            break;
        case LlFieldType.Boolean:
          try
          {
            // Convert.ToBoolean on a string accepts only "true" or "false", in any case and with
            // surrounding whitespace. For example, "1" throws FormatException and is kept as text,
            // and only that exception falls back.
            Content = Convert.ToBoolean(content, CultureInfo.InvariantCulture);
          }
          catch (FormatException)
          {
            Content = content.ToString();
            if (string.IsNullOrEmpty(Content as string))
              Content = null;
          }
          break;
        case LlFieldType.Text:
          // Text keeps the raw string unchanged, including an empty one.
          Content = content.ToString();
          break;
      }
    }

    /// <summary>
    /// Maps a number format to types. The listed numeric formats give double and Numeric, date and
    /// time formats give DateTime and Date, and the text format gives string and Text. Any unlisted
    /// format falls back to double and Numeric.
    /// </summary>
    private void SetTypes(NumFormat format)
    {
      switch (format)
      {
        case NumFormat.NUMFORMAT_GENERAL:
        case NumFormat.NUMFORMAT_NUMBER:
        case NumFormat.NUMFORMAT_NUMBER_D2:
        case NumFormat.NUMFORMAT_NUMBER_SEP:
        case NumFormat.NUMFORMAT_NUMBER_SEP_D2:
        case NumFormat.NUMFORMAT_CURRENCY_NEGBRA:
        case NumFormat.NUMFORMAT_CURRENCY_NEGBRARED: 
        case NumFormat.NUMFORMAT_CURRENCY_D2_NEGBRA: 
        case NumFormat.NUMFORMAT_CURRENCY_D2_NEGBRARED: 
        case NumFormat.NUMFORMAT_PERCENT: 
        case NumFormat.NUMFORMAT_PERCENT_D2: 
        case NumFormat.NUMFORMAT_SCIENTIFIC_D2: 
        case NumFormat.NUMFORMAT_FRACTION_ONEDIG: 
        case NumFormat.NUMFORMAT_FRACTION_TWODIG: 
        case NumFormat.NUMFORMAT_NUMBER_SEP_NEGBRA: 
        case NumFormat.NUMFORMAT_NUMBER_SEP_NEGBRARED: 
        case NumFormat.NUMFORMAT_NUMBER_D2_SEP_NEGBRA: 
        case NumFormat.NUMFORMAT_NUMBER_D2_SEP_NEGBRARED: 
        case NumFormat.NUMFORMAT_ACCOUNT: 
        case NumFormat.NUMFORMAT_ACCOUNTCUR: 
        case NumFormat.NUMFORMAT_ACCOUNT_D2: 
        case NumFormat.NUMFORMAT_ACCOUNT_D2_CUR: 
        case NumFormat.NUMFORMAT_CUSTOM_000P0E_PLUS0:
          DataType = typeof(double);
          FieldType = LlFieldType.Numeric;
          break;
        case NumFormat.NUMFORMAT_DATE:
        case NumFormat.NUMFORMAT_CUSTOM_D_MON_YY:
        case NumFormat.NUMFORMAT_CUSTOM_D_MON:
        case NumFormat.NUMFORMAT_CUSTOM_MON_YY:
        case NumFormat.NUMFORMAT_CUSTOM_HMM_AM:
        case NumFormat.NUMFORMAT_CUSTOM_HMMSS_AM:
        case NumFormat.NUMFORMAT_CUSTOM_HMM:
        case NumFormat.NUMFORMAT_CUSTOM_HMMSS:
        case NumFormat.NUMFORMAT_CUSTOM_MDYYYY_HMM:
        case NumFormat.NUMFORMAT_CUSTOM_MMSS:
        // This is also the value that getFormat in XlsTableRow returns for date-like custom format
        // strings carrying its marker.
        case NumFormat.NUMFORMAT_CUSTOM_H0MMSS:
        case NumFormat.NUMFORMAT_CUSTOM_MMSS0:
        case NumFormat.NUMFORMAT_DATE_FORMATTED:
          DataType = typeof(System.DateTime);
          FieldType = LlFieldType.Date;
          break;
        case NumFormat.NUMFORMAT_TEXT:
          DataType = typeof(string);
          FieldType = LlFieldType.Text;
          break;
        default:
          DataType = typeof(double);
          FieldType = LlFieldType.Numeric;
          break;
      }
    }
	}
}
