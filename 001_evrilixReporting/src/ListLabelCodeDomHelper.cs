/*
 * Builds CodeDom statements for generated setup code and appends each one to a CodeMemberMethod's
 * Statements, so the generated code follows the order of the calls. The generated code covers
 * option calls, LinkTo calls, property assignments and variable declarations with object creation.
 * GetObjectName derives variable names and, when asked, records each name with its object's UUID
 * in a caller-owned Hashtable. GetObjectNameFromID searches that same table to turn an ID back
 * into a name, for example for WriteLinkToMethod. Callers must pass one Hashtable across these
 * calls so names stay unique and earlier entries can be found.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.CodeDom;
using evrilix.Reporting.Dom;

namespace evrilix.Reporting
{
    internal static class ListLabelCodeDomHelper
    {
        #region Methods used by the CS and VB CodeDom generators for project, component and report

        /// <summary>
        /// The key and value go into the generated source as given, without quoting, and the target
        /// is the text prefix + ".GetParentComponent().Core". Callers must therefore pass
        /// source-ready text.
        /// </summary>
        internal static void AddOption(CodeMemberMethod method, string prefix, string key, string value)
        {
            CodeExpression[] args = new CodeExpression[]{
				new CodeArgumentReferenceExpression(key),
				new CodeSnippetExpression(value)
			};
            //Option setup: this.lL1.LlSetOption("Key", Value)
            CodeMethodInvokeExpression miex = new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(prefix + ".GetParentComponent().Core"),
                "LlSetOption", args);
            method.Statements.Add(miex);
        }

        /// <summary>
        /// Does a linear scan that compares string forms, so an ID matches a stored UUID string. It
        /// returns the first matching key, or null if none matches. Hashtable order is unspecified,
        /// so if several names share one value, such as the empty UUID, any of them may be
        /// returned.
        /// </summary>
        internal static object GetObjectNameFromID(ref Hashtable ht, object objectID)
        {
            object result = null;
            foreach (DictionaryEntry de in ht)
            {
                if (objectID.ToString() == de.Value.ToString())
                {
                    result = de.Key;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Emits parentObjectName.LinkTo(linkToObjectName, linkMode), with both names written as
        /// plain identifier text.
        /// </summary>
        internal static void WriteLinkToMethod(CodeMemberMethod method, object parentObjectName, object linkToObjectName, int linkMode)
        {
            CodeExpression[] args = new CodeExpression[]{
				new CodeVariableReferenceExpression(linkToObjectName.ToString()),
				new CodePrimitiveExpression(linkMode)
			};
            //Link setup: this.lL1.Objects["table1.table1header"].LinkTo(this.table1rows1, 1);      
            CodeMethodInvokeExpression miex = new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(parentObjectName.ToString()),
                "LinkTo", args);
            method.Statements.Add(miex);
        }

        /// <summary>
        /// Creates the table if it is null, so a ref caller always gets one back. When
        /// CreateNewObjectName is false, the name is only computed and nothing is recorded.
        /// </summary>
        internal static string GetObjectName(object obj, ref Hashtable objectNames, bool CreateNewObjectName)
        {
            if (objectNames == null) objectNames = new Hashtable();
            if (obj == null) throw new ArgumentNullException("obj", "Parameter may not be null");
            string myUUID = string.Empty;
            // Objects that are not both DomItem and ObjectBase are recorded with an empty UUID.
            if (obj is DomItem && obj is ObjectBase) myUUID = ((ObjectBase)obj).UUID;

            //Generate name for new instance object
            //e.g. for listlabel.common.table -> objtable         
            string myType = obj.ToString();
            // For a ToString of "evrilix.Reporting.Dom.Table", the text after the last dot gives
            // "objTable". With no dot, LastIndexOf gives -1, so the whole string is used.
            int lastPos = myType.LastIndexOf(".") + 1;
            object nameString = "obj" + myType.Substring(lastPos, myType.Length - lastPos);

            //create for new object
            if (CreateNewObjectName)
            {
                //check for already existent instances
                if (objectNames.ContainsKey(nameString))
                {
                    // The count includes the base key itself. If only "objTable" exists, the new
                    // name is "objTable2". With "objTable" and "objTable2" present, the next name
                    // is "objTable3".
                    int counter = 1;
                    foreach (DictionaryEntry de in objectNames)
                    {
                        if (de.Key.ToString().IndexOf(nameString.ToString()) != -1)
                            counter++;
                    }
                    nameString = nameString + counter.ToString();
                }
                objectNames.Add(nameString, myUUID);
            }
            return nameString.ToString();
        }

        /// <summary>
        /// Returns false when nothing is written: the property can't be read, the value is null, or
        /// a flag value is excluded.
        /// </summary>
        internal static bool WriteValue(CodeMemberMethod mtd, PropertyInfo p, object value, string objectname)
        {
            //don't try to read object property inaccessible or throws an object not set to instance of
            if (!p.CanRead || value == null)
                return false;

            // Skips a flag property whose value, read as an integer, has bit 4 set. If the text is
            // not numeric, FormatException is swallowed and the assignment is still emitted.
            if (p.PropertyType.FullName.IndexOf("LlProjectParameterFlag") > 0)
            {
                try
                {
                    int valAsInt = Convert.ToInt32(value.ToString());
                    if ((valAsInt & 4) == 4)
                        return false;
                }
                catch (FormatException)
                {

                }

            }

            string propertyName = p.Name;
            CodePropertyReferenceExpression left = new CodePropertyReferenceExpression(new CodeVariableReferenceExpression(objectname.ToString()), propertyName);
            CodeAssignStatement assignSta = null;

            //server.foo = bar
            //code supports enums, drawing colour attributes                		
            if (value.GetType().BaseType.FullName == "System.Enum")
            {
                CodeExpression enumField = null;
                CodeExpression myExpression = null;
                //support for enums with multiple flags
                //split catches undefined enum value exception
                foreach (string myValue in value.ToString().Split(new char[] { ',' }))
                {
                    enumField = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(value.GetType().FullName),
                                            myValue.Trim());
                    if (myExpression == null)
                        myExpression = enumField;
                    else
                        myExpression = new CodeBinaryOperatorExpression(myExpression,
                                                                    CodeBinaryOperatorType.BitwiseOr,
                                                                    enumField);
                }
                assignSta = new CodeAssignStatement(left, myExpression);

            }
            else if (p.PropertyType.FullName == "System.Drawing.Color")
            {
                // Color is written as a FromArgb snippet because CodePrimitiveExpression can't
                // hold it. For example, opaque red becomes FromArgb(-65536).
                Color tempColor = (Color)value;
                int colArgb = tempColor.ToArgb();
                assignSta = new CodeAssignStatement(left, new CodeSnippetExpression(string.Format("System.Drawing.Color.FromArgb({0})", colArgb)));
            }
            else
            {
                assignSta = new CodeAssignStatement(left, new CodePrimitiveExpression(value));
            }

            mtd.Statements.Add(assignSta);
            return true;
        }

        /// <summary>
        /// Despite the names, right is the assignment target and left is the assigned value. If
        /// either is null, nothing is added.
        /// </summary>
        internal static bool WriteValue(CodeMemberMethod mtd, CodeExpression right, CodeExpression left)
        {
            if (right == null)
                return false;

            if (left == null)
                return false;


            CodeAssignStatement assignSta = new CodeAssignStatement(right, left);
            mtd.Statements.Add(assignSta);
            return true;
        }

        /// <summary>
        /// Emits "DataType Name = new DataType(&lt;proName&gt;, ...)". The first constructor
        /// argument is a property reference with no target object, so it renders as the bare
        /// proName, and the collection's expressions follow it.
        /// </summary>
        internal static CodeVariableDeclarationStatement DeclareVariables(string DataType, string Name, string proName, CodeExpressionCollection collection)
        {
            CodeTypeReference typeRef = new CodeTypeReference(DataType);
            CodeVariableDeclarationStatement varDec = new CodeVariableDeclarationStatement(typeRef, Name);
            CodePropertyReferenceExpression pro = new CodePropertyReferenceExpression();
            CodeObjectCreateExpression createObj = new CodeObjectCreateExpression(typeRef, pro);
            pro.PropertyName = proName;
            if (collection != null)
            {
                foreach (CodeExpression ce in collection)
                {
                    createObj.Parameters.Add(ce);
                }
            }
            createObj.CreateType = typeRef;
            varDec.InitExpression = createObj;
            return varDec;
        }


        /// <summary>
        /// Same as the overload above, but the constructor arguments come only from the collection,
        /// and null gives an empty argument list.
        /// </summary>
        internal static CodeVariableDeclarationStatement DeclareVariables(string DataType, string Name, CodeExpressionCollection collection)
        {
            CodeTypeReference typeRef = new CodeTypeReference(DataType);
            CodeVariableDeclarationStatement varDec = new CodeVariableDeclarationStatement(typeRef, Name);
            CodeObjectCreateExpression createObj = new CodeObjectCreateExpression(typeRef);
            if (collection != null)
            {
                foreach (CodeExpression ce in collection)
                {
                    createObj.Parameters.Add(ce);
                }
            }
            createObj.CreateType = typeRef;
            varDec.InitExpression = createObj;
            return varDec;
        }

        #endregion
    }
}
