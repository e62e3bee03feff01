/*
 * Models the form input elements of the report DOM. All of them are stored under the DOM type
 * "Input" and are told apart by an InputObjectType code: "0" for ObjectInputEdit, "1" for
 * ObjectInputCheckbox, "2" for ObjectInputCombobox and "3" for ObjectInputButton, each passed up
 * by the subclass when it is built from a collection. ObjectInputBase holds the shared tooltip and
 * edit-lock settings. Its CopyFrom builds a wrapper of the source's subtype over this item before
 * copying whenever the source is a different input subtype. The button also generates CodeDOM
 * statements by reflecting over its own properties and those of its action.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.Collections;
    using System.ComponentModel;
    using System.Reflection;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// This abstract base's collection constructors create the DOM item with type "Input" and, when
    /// a subtype code is given, write that code to InputObjectType right after creation.
    /// </summary>
    public abstract class ObjectInputBase : ObjectBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectInputBase()
        {
        }

        /// <summary>
        /// Passes objectType straight to ObjectBase, so subclasses calling this with their code
        /// (for example "0") record that code, not "Input", as InternalObjectType.
        /// </summary>
        internal ObjectInputBase(string objectType, DomItem item) : base(objectType, item)
        {
        }

        /// <summary>
        /// Chains to the two-argument collection constructor, which creates an "Input" item at the
        /// end without setting InputObjectType.
        /// </summary>
        protected ObjectInputBase(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// InputObjectType is written after ObjectBase has created the item and inserted the
        /// wrapper.
        /// </summary>
        protected ObjectInputBase(string objType, CollectionObjectBases objectCollection, int index) : base("Input", objectCollection, index)
        {
            this.SetProperty("InputObjectType", objType);
        }

        protected ObjectInputBase(CollectionObjectBases objectCollection, int index) : base("Input", objectCollection, index)
        {
        }

        /// <summary>
        /// Wraps an existing item and records "Input" as the object type; the subtype code is not
        /// touched.
        /// </summary>
        internal ObjectInputBase(DomItem item) : base("Input", item)
        {
        }

        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            // Any non-input source is rejected with LL_InvalidOperation_Exception before anything
            // is copied.
            if (!(source is ObjectInputBase))
            {
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");
            }
            // When Helper.ObjectsAreOfEqualType reports a mismatch, the copy is delegated to a new
            // wrapper of the source's subtype built over this item; otherwise the ObjectBase copy
            // runs directly.
            if (!Helper.ObjectsAreOfEqualType(this, source))
            {
                ObjectInputBase target;
                // The subtype is chosen from the source's InputObjectType: a source with "2", for
                // example, yields an ObjectInputCombobox over this item, and any value outside "0"
                // to "3" throws.
                switch (source.GetProperty("InputObjectType"))
                {
                    case "0":
                        // Passing this calls the internal DomItem constructor of the subtype.
                        target = new ObjectInputEdit(this);
                        break;

                    case "1":
                        target = new ObjectInputCheckbox(this);
                        break;

                    case "2":
                        target = new ObjectInputCombobox(this);
                        break;

                    case "3":
                    {
                        target = new ObjectInputButton(this);
                        // For buttons, the type code is written before Action is touched, and the
                        // source's ActionType is copied onto the new button's action ahead of the
                        // general copy.
                        target.SetProperty("InputObjectType", "3");
                        ObjectInputButton button = target as ObjectInputButton;
                        button.Action.ActionType = (source as ObjectInputButton).Action.ActionType;
                        break;
                    }
                    default:
                        throw new LL_InvalidOperation_Exception("Invalid InputObjectType");
                }
                // Every branch ends by writing the source's InputObjectType to the new wrapper
                // before delegating the copy.
                target.SetProperty("InputObjectType", source.GetProperty("InputObjectType"));
                // This recursive call runs on an object of the source's subtype, with the same
                // arguments.
                target.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
            }
            else
            {
                base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
            }
        }

        /// <summary>
        /// Input objects report no animation: this property hides ObjectBase.Animation and returns
        /// null, though a reference typed as ObjectBase still reaches the base getter.
        /// </summary>
        public PropertyAnimation Animation =>
            null;

        public string Tooltip
        {
            get
            {
                return this.GetProperty("Tooltip");
            }
            set
            {
                this.SetProperty("Tooltip", value);
            }
        }

        public string Uneditable
        {
            get
            {
                // Only a missing Uneditable property is tolerated here;
                // LL_InvalidOperation_Exception is not caught and reaches the caller.
                try
                {
                    return this.GetProperty("Uneditable");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
            set
            {
                try
                {
                    this.SetProperty("Uneditable", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }

    public class ObjectInputEdit : ObjectInputBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectInputEdit()
        {
        }

        public ObjectInputEdit(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Passes "0" as the subtype code, which ObjectInputBase writes to InputObjectType after
        /// creating the "Input" item.
        /// </summary>
        public ObjectInputEdit(CollectionObjectBases objectCollection, int index) : base(0.ToString(), objectCollection, index)
        {
        }

        internal ObjectInputEdit(DomItem item) : base(0.ToString(), item)
        {
        }

        public string Alignment
        {
            get
            {
                return this.GetProperty("Alignment");
            }
            set
            {
                this.SetProperty("Alignment", value);
            }
        }

        /// <summary>
        /// DefaultValue maps to the DOM property "DefaultValueText".
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return this.GetProperty("DefaultValueText");
            }
            set
            {
                this.SetProperty("DefaultValueText", value);
            }
        }

        /// <summary>
        /// Answers true for "DefaultValue", the .NET name whose value is stored as
        /// DefaultValueText; every other name goes to the base check.
        /// </summary>
        public override bool PropertyExists(string propertyName)
        {
            if (propertyName == "DefaultValue")
            {
                return true;
            }
            return base.PropertyExists(propertyName);
        }

        public string FieldName
        {
            get
            {
                return this.GetProperty("FieldName");
            }
            set
            {
                this.SetProperty("FieldName", value);
            }
        }

        public PropertyFilling Filling =>
            new PropertyFilling(base.GetObject("Filling"));

        public PropertyFontExt Font =>
            new PropertyFontExt(base.GetObject("Font"));

        public PropertyRectangleFrame Frame =>
            new PropertyRectangleFrame(base.GetObject("Frame"));

        public string Multiline
        {
            get
            {
                return this.GetProperty("Multiline");
            }
            set
            {
                this.SetProperty("Multiline", value);
            }
        }

        public string NeedInput
        {
            get
            {
                return this.GetProperty("NeedInput");
            }
            set
            {
                this.SetProperty("NeedInput", value);
            }
        }

        public PropertyInputEditVerification Verification =>
            new PropertyInputEditVerification(base.GetObject("Verification"));
    }

    public class ObjectInputCheckbox : ObjectInputBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectInputCheckbox()
        {
        }

        public ObjectInputCheckbox(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Passes "1" as the subtype code, written to InputObjectType once the item exists.
        /// </summary>
        public ObjectInputCheckbox(CollectionObjectBases objectCollection, int index) : base(1.ToString(), objectCollection, index)
        {
        }

        /// <summary>
        /// Wraps an existing item; the "1" goes to ObjectBase as the recorded object type.
        /// </summary>
        internal ObjectInputCheckbox(DomItem item) : base(1.ToString(), item)
        {
        }

        public string CheckboxType
        {
            get
            {
                return this.GetProperty("CheckboxType");
            }
            set
            {
                this.SetProperty("CheckboxType", value);
            }
        }

        /// <summary>
        /// For checkboxes, DefaultValue is stored in "DefaultValueBool", unlike in the edit and
        /// combobox inputs.
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return this.GetProperty("DefaultValueBool");
            }
            set
            {
                this.SetProperty("DefaultValueBool", value);
            }
        }

        public string FieldName
        {
            get
            {
                return this.GetProperty("FieldName");
            }
            set
            {
                this.SetProperty("FieldName", value);
            }
        }

        public PropertyFilling Filling =>
            new PropertyFilling(base.GetObject("Filling"));

        public PropertyRectangleFrame Frame =>
            new PropertyRectangleFrame(base.GetObject("Frame"));
    }

    public class ObjectInputCombobox : ObjectInputBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectInputCombobox()
        {
        }

        public ObjectInputCombobox(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Passes "2" as the subtype code, written to InputObjectType when the item is created.
        /// </summary>
        public ObjectInputCombobox(CollectionObjectBases objectCollection, int index) : base(2.ToString(), objectCollection, index)
        {
        }

        internal ObjectInputCombobox(DomItem item) : base(2.ToString(), item)
        {
        }

        public string Alignment
        {
            get
            {
                return this.GetProperty("Alignment");
            }
            set
            {
                this.SetProperty("Alignment", value);
            }
        }

        /// <summary>
        /// Choices is kept as a single string; no splitting into items happens here.
        /// </summary>
        public string Choices
        {
            get
            {
                return this.GetProperty("Choices");
            }
            set
            {
                this.SetProperty("Choices", value);
            }
        }

        /// <summary>
        /// This uses the same DOM name as the edit field's DefaultValue, but there is no
        /// PropertyExists override in this class.
        /// </summary>
        public string DefaultValue
        {
            get
            {
                return this.GetProperty("DefaultValueText");
            }
            set
            {
                this.SetProperty("DefaultValueText", value);
            }
        }

        public string Editable
        {
            get
            {
                return this.GetProperty("Editable");
            }
            set
            {
                this.SetProperty("Editable", value);
            }
        }

        public string FieldName
        {
            get
            {
                return this.GetProperty("FieldName");
            }
            set
            {
                this.SetProperty("FieldName", value);
            }
        }

        public PropertyFilling Filling =>
            new PropertyFilling(base.GetObject("Filling"));

        public PropertyFontExt Font =>
            new PropertyFontExt(base.GetObject("Font"));

        public PropertyRectangleFrame Frame =>
            new PropertyRectangleFrame(base.GetObject("Frame"));

        public string NeedInput
        {
            get
            {
                return this.GetProperty("NeedInput");
            }
            set
            {
                this.SetProperty("NeedInput", value);
            }
        }
    }

    public class ObjectInputButton : ObjectInputBase
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectInputButton()
        {
        }

        public ObjectInputButton(CollectionObjectBases objectCollection) : this(objectCollection, objectCollection.Count)
        {
        }

        /// <summary>
        /// Passes "3" as the subtype code; the button's action lives in the "Button" sub-object
        /// exposed as Action.
        /// </summary>
        public ObjectInputButton(CollectionObjectBases objectCollection, int index) : base(3.ToString(), objectCollection, index)
        {
        }

        internal ObjectInputButton(DomItem item) : base(3.ToString(), item)
        {
        }

        /// <summary>
        /// Emits CodeDOM statements that recreate this button under the expression named prefix. It
        /// first declares a variable for the action if ActionType is not "0", then writes
        /// statements for the button's own properties, then writes assignments for the action's
        /// properties.
        /// </summary>
        internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            string objectName = "";
            // An ActionType of "0" gets no declared variable; other action types get a declaration
            // built from the action's runtime type name, an object name and the expression text
            // prefix + ".Action".
            if (this.Action.ActionType != "0")
            {
                objectName = ListLabelCodeDomHelper.GetObjectName(this.Action, ref objectNames, true);
                CodeVariableDeclarationStatement statement = ListLabelCodeDomHelper.DeclareVariables(this.Action.GetType().ToString(), objectName, prefix + ".Action", null);
                method.Statements.Add(statement);
            }
            foreach (PropertyInfo info in base.GetType().GetProperties())
            {
                // Sub-objects recurse with a longer prefix, so a Font property under prefix "btn"
                // becomes "btn.Font". The action is skipped here because it is written separately
                // below, and a null sub-object is skipped too. IsSubclassOf excludes properties
                // typed as DomItem itself.
                if (info.PropertyType.IsSubclassOf(typeof(DomItem)))
                {
                    DomItem item = (DomItem) info.GetValue(this, null);
                    if ((item != null) && !(item is PropertyInputButtonActionBase))
                    {
                        item.GenerateCode(method, prefix + "." + info.Name, objectNames);
                    }
                }
                else if (info.CanWrite && (info.CanRead && (info.Name != "UUID")))
                {
                    // Plain values come only from read-write properties other than UUID.
                    object propertyValue;
                    try
                    {
                        propertyValue = info.GetValue(this, null);
                    }
                    catch (TargetInvocationException)
                    {
                        // Reflection wraps getter exceptions in TargetInvocationException; a
                        // failing string property is skipped, while a property of any other type
                        // rethrows.
                        if (info.PropertyType != typeof(string))
                        {
                            throw;
                        }
                        continue;
                    }
                    ListLabelCodeDomHelper.WriteValue(method, info, propertyValue, prefix);
                }
            }
            // The action's properties are then assigned through a cast of prefix.Action to the
            // type named by the action's ToString(), giving statements of the form
            // ((T)btn.Action).Property = "text".
            objectName = ListLabelCodeDomHelper.GetObjectName(this.Action, ref objectNames, true);
            foreach (PropertyInfo actionInfo in this.Action.GetType().GetProperties())
            {
                // Only writable action properties with a non-null value are emitted, and each
                // value is written as its ToString() text.
                if (actionInfo.CanWrite && (actionInfo.GetValue(this.Action, null) != null))
                {
                    CodePropertyReferenceExpression expression = new CodePropertyReferenceExpression {
                        PropertyName = actionInfo.Name.ToString(),
                        TargetObject = new CodeCastExpression { 
                            Expression = new CodePropertyReferenceExpression { 
                                PropertyName = "Action",
                                TargetObject = new CodeVariableReferenceExpression { VariableName = prefix }
                            },
                            TargetType = new CodeTypeReference(this.Action.ToString())
                        }
                    };
                    CodePrimitiveExpression value = new CodePrimitiveExpression {
                        Value = actionInfo.GetValue(this.Action, null).ToString()
                    };
                    ListLabelCodeDomHelper.WriteValue(method, expression, value);
                }
            }
        }

        public PropertyInputButtonActionBase Action
        {
            get
            {
                // Each read wraps the "Button" sub-object and passes it through
                // Helper.SafeButtonActionCast; there is no null fallback here.
                return Helper.SafeButtonActionCast(new PropertyInputButtonActionBase(base.GetObject("Button")));
            }
            // Only assembly code can swap the action, via ReplaceObject on "Button".
            internal set
            {
                this.ReplaceObject("Button", value);
            }
        }

        public PropertyFontExt Font =>
            new PropertyFontExt(base.GetObject("Font"));

        public string Text
        {
            get
            {
                return this.GetProperty("Text");
            }
            set
            {
                this.SetProperty("Text", value);
            }
        }
    }
}
