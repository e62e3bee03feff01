namespace evrilix.Reporting.Dom
{
    using System.CodeDom;
    using System.Collections;
    using System.Reflection;
    using Core = evrilix.Reporting.ListLabelCodeDomHelper;

    /// <summary>
    /// The code generator's helper as the object-model classes call it: the members of evrilix.Reporting.ListLabelCodeDomHelper
    /// (forwarded, since this class captures the unqualified calls in Dom/) plus the short forms DomObjects.cs uses.
    /// </summary>
    internal static class ListLabelCodeDomHelper
    {
        internal static void AddOption(CodeMemberMethod method, string prefix, string key, string value) => Core.AddOption(method, prefix, key, value);
        internal static object GetObjectNameFromID(ref Hashtable ht, object objectID) => Core.GetObjectNameFromID(ref ht, objectID);
        internal static void WriteLinkToMethod(CodeMemberMethod method, object parentObjectName, object linkToObjectName, int linkMode) => Core.WriteLinkToMethod(method, parentObjectName, linkToObjectName, linkMode);
        internal static string GetObjectName(object obj, ref Hashtable objectNames, bool createNewObjectName) => Core.GetObjectName(obj, ref objectNames, createNewObjectName);
        internal static string GetObjectName(object obj, ref Hashtable objectNames) => Core.GetObjectName(obj, ref objectNames, true);
        internal static bool WriteValue(CodeMemberMethod mtd, PropertyInfo p, object value, string objectname) => Core.WriteValue(mtd, p, value, objectname);
        internal static bool WriteValue(CodeMemberMethod mtd, CodeExpression right, CodeExpression left) => Core.WriteValue(mtd, right, left);
        internal static CodeVariableDeclarationStatement DeclareVariables(string dataType, string name, string proName, CodeExpressionCollection collection) => Core.DeclareVariables(dataType, name, proName, collection);
        internal static CodeVariableDeclarationStatement DeclareVariables(string dataType, string name, CodeExpressionCollection collection) => Core.DeclareVariables(dataType, name, collection);

        /// <summary>Declares a variable of the type, cast from the prefix expression.</summary>
        internal static CodeVariableDeclarationStatement DeclareVariables(string dataType, string name, string prefix) =>
            new CodeVariableDeclarationStatement(new CodeTypeReference(dataType), name, new CodeCastExpression(dataType, new CodeSnippetExpression(prefix)));
    }
}

namespace evrilix.Reporting.Designer
{
    using System.Collections;

    /// <summary>The code generator's helper as the chart definitions call it (Designer.ListLabelCodeDomHelper).</summary>
    internal static class ListLabelCodeDomHelper
    {
        internal static string GetObjectName(object obj, ref Hashtable objectNames, bool createNewObjectName) =>
            evrilix.Reporting.ListLabelCodeDomHelper.GetObjectName(obj, ref objectNames, createNewObjectName);
    }
}
