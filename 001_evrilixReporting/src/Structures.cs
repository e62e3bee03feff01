/*
 * Defines the exception types this reporting layer raises, each a serializable subclass of
 * ListLabelException, along with ListLabelExportOptions, a string-keyed table of export option
 * values. Most exceptions only forward the usual message, inner-exception and serialization
 * constructors to the base class. A few build their message from a single argument and keep that
 * argument in a read-only property. ListLabelExportOptions accepts keys either as raw strings or
 * as LlExportOption values, which ExportEnumHelper turns into the same strings. Its Clear also
 * resets the export parameters on the parent ListLabel's core whenever a parent was supplied.
 */
using System;
using System.Runtime.Serialization;
using System.Collections;

namespace evrilix.Reporting
{
    /// <summary>
    /// The Serializable attribute combined with the protected (SerializationInfo, StreamingContext)
    /// constructor lets runtime serialization rebuild the exception, for example when it crosses an
    /// application domain boundary. The sibling classes below repeat this same four-constructor
    /// shape.
    /// </summary>
    [Serializable]
    public class LL_NoWebServerLicense_Exception : ListLabelException
    {
        public LL_NoWebServerLicense_Exception() { }
        public LL_NoWebServerLicense_Exception(string message) : base(message) {}
        public LL_NoWebServerLicense_Exception(string message, Exception innerException) : base (message, innerException) {}
        /// <summary>
        /// Runtime serialization calls this constructor to rebuild the exception, and the base
        /// class restores the message and inner exception from info.
        /// </summary>
        protected LL_NoWebServerLicense_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_TooManyConcurrentPrintJobs_Exception : ListLabelException
    {
        public LL_TooManyConcurrentPrintJobs_Exception() { }
        public LL_TooManyConcurrentPrintJobs_Exception(string message) : base(message) {}
        public LL_TooManyConcurrentPrintJobs_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_TooManyConcurrentPrintJobs_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_DrawingNotFound_Exception : ListLabelException
    {
        public LL_DrawingNotFound_Exception() { }
        public LL_DrawingNotFound_Exception(string message) : base(message) {}
        public LL_DrawingNotFound_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_DrawingNotFound_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    /// <summary>
    /// LL_InvalidDataMemberException derives from this class, so a catch block for
    /// LL_BadDatabaseStructure_Exception also catches invalid DataMember errors.
    /// </summary>
    [Serializable]
    public class LL_BadDatabaseStructure_Exception : ListLabelException
    {
        public LL_BadDatabaseStructure_Exception() { }
        public LL_BadDatabaseStructure_Exception(string message) : base(message) {}
        public LL_BadDatabaseStructure_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_BadDatabaseStructure_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_InvalidDataMemberException : LL_BadDatabaseStructure_Exception
    {
        /// <summary>
        /// Holds the rejected DataMember text. The private setter means only the constructors below
        /// assign it.
        /// </summary>
        public string DataMemberValue { get; private set; }
        
        /// <summary>
        /// Leaves DataMemberValue null and uses the base class's default message.
        /// </summary>
        public LL_InvalidDataMemberException(){}
        
        public LL_InvalidDataMemberException(string message, Exception innerException) : base(message, innerException){ }

        /// <summary>
        /// Unlike the sibling classes, the single string here is the offending DataMember value,
        /// not a message. For example, passing "Orders" produces the message "The value 'Orders' is
        /// invalid for the DataMember property because that table was not found in the data
        /// source." and sets DataMemberValue to "Orders".
        /// </summary>
        public LL_InvalidDataMemberException(string dataMemberValue) : base($"The value '{dataMemberValue}' is invalid for the DataMember property because that table was not found in the data source.")
        {
            this.DataMemberValue = dataMemberValue;
        }

        /// <summary>
        /// Reads back the entry that GetObjectData stored under the key "DataMemberValue". Both
        /// sides use nameof, so renaming the property changes the key in both places, but data
        /// serialized under the old key could no longer be read.
        /// </summary>
        protected LL_InvalidDataMemberException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            this.DataMemberValue = info.GetString(nameof(DataMemberValue));
        }

        /// <summary>
        /// Base data is written first, so the message and inner exception travel along with the
        /// extra DataMemberValue entry.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(DataMemberValue), DataMemberValue);
        }
    }

    [Serializable]
    public class LL_IdleIteration_Exception : ListLabelException
    {
        public LL_IdleIteration_Exception() { }
        public LL_IdleIteration_Exception(string message) : base(message) {}
        public LL_IdleIteration_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_IdleIteration_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_BadVersion_Exception : ListLabelException
    {
        public LLSTG_BadVersion_Exception() { }
        public LLSTG_BadVersion_Exception(string message) : base(message) {}
        public LLSTG_BadVersion_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_BadVersion_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_Read_Exception : ListLabelException
    {
        public LLSTG_Read_Exception() { }
        public LLSTG_Read_Exception(string message) : base(message) {}
        public LLSTG_Read_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_Read_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_Write_Exception : ListLabelException
    {
        public LLSTG_Write_Exception() { }
        public LLSTG_Write_Exception(string message) : base(message) {}
        public LLSTG_Write_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_Write_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_UnknownSystem_Exception : ListLabelException
    {
        public LLSTG_UnknownSystem_Exception() { }
        public LLSTG_UnknownSystem_Exception(string message) : base(message) {}
        public LLSTG_UnknownSystem_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_UnknownSystem_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
   [Serializable]
    public class LLSTG_BadHandle_Exception : ListLabelException
    {
        public LLSTG_BadHandle_Exception() { }
        public LLSTG_BadHandle_Exception(string message) : base(message) {}
        public LLSTG_BadHandle_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_BadHandle_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_EndOfList_Exception : ListLabelException
    {
        public LLSTG_EndOfList_Exception() { }
        public LLSTG_EndOfList_Exception(string message) : base(message) {}
        public LLSTG_EndOfList_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_EndOfList_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_BadJob_Exception : ListLabelException
    {
        public LLSTG_BadJob_Exception() { }
        public LLSTG_BadJob_Exception(string message) : base(message) {}
        public LLSTG_BadJob_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_BadJob_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
   [Serializable]
    public class LLSTG_AccessDenied_Exception : ListLabelException
    {
        public LLSTG_AccessDenied_Exception() { }
        public LLSTG_AccessDenied_Exception(string message) : base(message) {}
        public LLSTG_AccessDenied_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_AccessDenied_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_BadStorage_Exception : ListLabelException
    {
        public LLSTG_BadStorage_Exception() { }
        public LLSTG_BadStorage_Exception(string message) : base(message) {}
        public LLSTG_BadStorage_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_BadStorage_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_CannotGetMetaFile_Exception : ListLabelException
    {
        public LLSTG_CannotGetMetaFile_Exception() { }
        public LLSTG_CannotGetMetaFile_Exception(string message) : base(message) {}
        public LLSTG_CannotGetMetaFile_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_CannotGetMetaFile_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LLSTG_NoStorage_Exception : ListLabelException
    {
        public LLSTG_NoStorage_Exception() { }
        public LLSTG_NoStorage_Exception(string message) : base(message) {}
        public LLSTG_NoStorage_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LLSTG_NoStorage_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_WrongThreadID_Exception : ListLabelException
    {
        public LL_WrongThreadID_Exception() { }
        public LL_WrongThreadID_Exception(string message) : base(message) {}
        public LL_WrongThreadID_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_WrongThreadID_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_NoWebDesigner_Exception : ListLabelException
    {
        public LL_NoWebDesigner_Exception() { }
        public LL_NoWebDesigner_Exception(string message) : base(message) {}
        public LL_NoWebDesigner_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_NoWebDesigner_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_UnknownProperty_Exception : ListLabelException
    {
        public LL_UnknownProperty_Exception() { }
        public LL_UnknownProperty_Exception(string message) : base(message) {}
        public LL_UnknownProperty_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_UnknownProperty_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_InvalidOperation_Exception : ListLabelException
    {
        public LL_InvalidOperation_Exception() { }
        public LL_InvalidOperation_Exception(string message) : base(message) {}
        public LL_InvalidOperation_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_InvalidOperation_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_FileExists_Exception : ListLabelException
    {
        public LL_FileExists_Exception() { }
        public LL_FileExists_Exception(string message) : base(message) {}
        public LL_FileExists_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_FileExists_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_SaveCfg_Exception : ListLabelException
    {
        public LL_SaveCfg_Exception() { }
        public LL_SaveCfg_Exception(string message) : base(message) {}
        public LL_SaveCfg_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_SaveCfg_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_General_Exception : ListLabelException
    {
        public LL_General_Exception() { }
        public LL_General_Exception(string message) : base(message) {}
        /// <summary>
        /// Builds the message from a numeric code. An errorCode of -1 produces "General List &amp;
        /// Label Exception (code -1)". The code is only embedded in the text and is not kept in a
        /// property.
        /// </summary>
        public LL_General_Exception(int errorCode) : base(string.Format("General List & Label Exception (code {0})", errorCode)) { }
        public LL_General_Exception(string message, Exception innerException) : base (message, innerException) {}
        protected LL_General_Exception(SerializationInfo info, StreamingContext context) : base(info, context) {}
    }
    [Serializable]
    public class LL_Google_Table_Structure_Exception : ListLabelException
    {
        /// <summary>
        /// The parameterless form supplies a fixed default message instead of the base class's
        /// default.
        /// </summary>
        public LL_Google_Table_Structure_Exception()
            :base("Can not read the sheets structure."){}
        public LL_Google_Table_Structure_Exception(string message): base(message) { }
        protected LL_Google_Table_Structure_Exception(SerializationInfo serializationInfo, StreamingContext streamingContext): base(serializationInfo, streamingContext) { }
        public LL_Google_Table_Structure_Exception(string message, Exception innerException): base(message, innerException) { }
        
    }
    [Serializable]
    public class ListLabelDbProviderNotInstalledException : ListLabelException
    {
        /// <summary>
        /// Serves as the message prefix. The requested provider name is appended directly after the
        /// colon and space.
        /// </summary>
        private const string MessageText = "No factory is available for the required ADO.NET data provider type(s): ";

        /// <summary>
        /// Stays null when the parameterless constructor is used.
        /// </summary>
        public string RequestedProviderName { get; private set; }

        /// <summary>
        /// Spells out the prefix with "Unknown" appended, because no provider name is available
        /// here.
        /// </summary>
        public ListLabelDbProviderNotInstalledException() : base("No factory is available for the required ADO.NET data provider type(s): Unknown")
        {
        }

        /// <summary>
        /// Passing "Npgsql" yields a message ending in "type(s): Npgsql". Passing null gives a
        /// message ending in ": ", since string concatenation treats null as empty.
        /// </summary>
        public ListLabelDbProviderNotInstalledException(string requestedProviderName) : base(MessageText + requestedProviderName)
        {
            this.RequestedProviderName = requestedProviderName;
        }

        /// <summary>
        /// Only delegates to the base class, so SerializationInfo receives just the base exception
        /// data.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// Rebuilds only the base exception state. RequestedProviderName is not read here and stays
        /// at its default.
        /// </summary>
        protected ListLabelDbProviderNotInstalledException(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext)
        {
        }

        public ListLabelDbProviderNotInstalledException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
    
    [Serializable]
    public class ListLabelIdenticalTableNamesException : ListLabelException
    {
        /// <summary>
        /// The table name that was registered twice. It is set only by the single-string
        /// constructor.
        /// </summary>
        public string TableName { get; private set; }

        /// <summary>
        /// The single string is treated as a table name and embedded in a message that points to
        /// the PrefixTableNameWithSchema setting. Registering "Customers" twice, for example, names
        /// "Customers" in that message.
        /// </summary>
        public ListLabelIdenticalTableNamesException(string tableName) : base($"A table with the name {tableName} was registered more than once. If you want to add tables from different schemas, make sure to set PrefixTableNameWithSchema to true.")
        {
            TableName = tableName;
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// Rebuilds only the base exception state, so TableName stays at its default here.
        /// </summary>
        protected ListLabelIdenticalTableNamesException(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext)
        {
        }

        public ListLabelIdenticalTableNamesException()
        {
        }

        public ListLabelIdenticalTableNamesException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    [Serializable]
    public class ListLabelInvalidRelationException : ListLabelException
    {
        /// <summary>
        /// The name of the rejected relation. It is set only by the single-string constructor.
        /// </summary>
        public string RelationName { get; private set; }

        /// <summary>
        /// The same message covers both failure causes: a name already in use, or referenced tables
        /// or columns that are unavailable. The message alone does not say which cause applied.
        /// </summary>
        public ListLabelInvalidRelationException(string relationName) : base($"The relation '{relationName}' is invalid: Either the name is already in use, or the referenced tables or columns are not available.")
        {
            RelationName = relationName;
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        /// <summary>
        /// Rebuilds only the base exception state, so RelationName stays at its default here.
        /// </summary>
        protected ListLabelInvalidRelationException(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext)
        {
        }

        public ListLabelInvalidRelationException()
        {
        }

        public ListLabelInvalidRelationException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    [Serializable]
    public class ListLabelAccessDeniedException : ListLabelException
    {
        /// <summary>
        /// The err text becomes the exception message unchanged.
        /// </summary>
        public ListLabelAccessDeniedException(string err) : base(err)
        {
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        protected ListLabelAccessDeniedException(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext)
        {
        }

        public ListLabelAccessDeniedException()
        {
        }

        public ListLabelAccessDeniedException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    /// <summary>
    /// Keeps export options as string pairs in a Hashtable. Overloads that take an enum convert the
    /// option to its string key through ExportEnumHelper.GetExportOptionString, so a string key and
    /// the enum option it maps to address the same entry.
    /// </summary>
    public class ListLabelExportOptions
    {

        /// <summary>
        /// Is null only when the private constructor was used. In that case Clear empties just the
        /// local table.
        /// </summary>
        ListLabel _parent = null;
        /// <summary>
        /// The key and value store behind Contains, the indexers, Count, Keys and Add.
        /// </summary>
        Hashtable internalHashtable = new Hashtable();

        /// <summary>
        /// Private, so code outside this class must supply a parent.
        /// </summary>
        ListLabelExportOptions()
        {
        }

        public ListLabelExportOptions(ListLabel parent)
        {
            _parent = parent;
        }

        /// <summary>
        /// When a parent exists, this first calls LlXSetParameter on the parent's core for the
        /// export extension with empty strings, and only then empties the local table. Without a
        /// parent, only the local table is cleared.
        /// </summary>
        public void Clear()
        {
            if (_parent != null)
            {
                _parent.Core.LlXSetParameter(LlExtensionType.Export, string.Empty, string.Empty, string.Empty);
            }
            internalHashtable.Clear();
        }

        /// <summary>
        /// Tests only the local table. A null option makes Hashtable.Contains throw
        /// ArgumentNullException.
        /// </summary>
        public bool Contains(string option)
        {
            return internalHashtable.Contains(option);
        }
        public bool Contains(LlExportOption option)
        {
            return Contains(ExportEnumHelper.GetExportOptionString(option));
        }

        /// <summary>
        /// Reading a key that is missing returns null, because the Hashtable indexer returns null
        /// rather than throwing. Assigning to a key adds it, or overwrites the existing value.
        /// </summary>
        public string this[string option]
        {
            get
            {
                return (string)internalHashtable[option];
            }
            set
            {
                internalHashtable[option] = value;
            }
        }
        /// <summary>
        /// Maps the enum to its string key and then goes through the string indexer, so reads and
        /// writes behave exactly as they do there.
        /// </summary>
        public string this[LlExportOption option]
        {
            get
            {
                return this[ExportEnumHelper.GetExportOptionString(option)];
            }
            set
            {
                this[ExportEnumHelper.GetExportOptionString(option)] = value;
            }
        }

        /// <summary>
        /// Counts distinct keys. Add and the setters never create duplicates, so every option is
        /// counted once.
        /// </summary>
        public int Count
        {
            get
            {
                return internalHashtable.Count;
            }
        }

        /// <summary>
        /// Exposes the Hashtable's own key collection, typed as the non-generic ICollection.
        /// </summary>
        public ICollection Keys
        {
            get
            {
                return internalHashtable.Keys;
            }
        }

        /// <summary>
        /// Hashtable.Add throws when the key already exists, so any existing entry is removed
        /// first. As a result, Add("A", "1") followed by Add("A", "2") leaves one entry "A" with
        /// the value "2" and a Count of 1. A null option throws ArgumentNullException from
        /// Contains.
        /// </summary>
        public void Add(string option, string value)
        {
            if (Contains(option))
            {
                internalHashtable.Remove(option);
            }
            internalHashtable.Add(option, value);
        }
        /// <summary>
        /// Converts the enum option to its string key and reuses the string overload, so the same
        /// replace-on-duplicate behaviour applies.
        /// </summary>
        public void Add(LlExportOption option, string value)
        {
            Add(ExportEnumHelper.GetExportOptionString(option), value);
        }


    }
}
