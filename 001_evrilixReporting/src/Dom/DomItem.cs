/*
 * Wraps an engine object-model handle so that properties and sub-objects are read and written
 * through LlCore calls or, in ghost mode, through in-memory stores that never reach the engine. A
 * constructor given a parent item copies its owning ListLabel. It copies the parent's ghost state
 * only when the new wrapper addresses the very same handle. Sub-objects fetched by index or by
 * name come back as DomEntityCollection wrappers, which subclasses re-wrap in their typed classes.
 * CopyFrom and GenerateCode walk the runtime type's string properties by reflection, and the
 * virtual hooks at the end let subclasses rename, hide or describe individual properties.
 */
namespace evrilix.Reporting.Dom
{
    using System;
    using System.CodeDom;
    using System.Collections;
    using System.Collections.Generic;

    /// <summary>
    /// Base of every object of the project's object model: a handle on an engine DOM object with its properties and sub-objects.
    /// </summary>
    public class DomItem
    {
        /// <summary>
        /// Engine handle of this object; it stays zero after the parameterless constructor until a
        /// subclass constructor assigns it.
        /// </summary>
        internal IntPtr domHandle;
        private ListLabel _parent;
        /// <summary>
        /// Child items in ghost mode, created on first access and handed by reference to
        /// same-handle ghost wrappers, so they share one list.
        /// </summary>
        private List<DomItem> _ghostModeCollectionMap;
        /// <summary>
        /// Property values in ghost mode, keyed by name; each DomItem instance gets its own
        /// dictionary, and no constructor shares it.
        /// </summary>
        private readonly Dictionary<string, string> _ghostProperties = new Dictionary<string, string>();

        internal DomItem() { }

        /// <summary>
        /// A null item yields a zero handle with no owner and ghost mode off.
        /// </summary>
        internal DomItem(DomItem item) : this(item, item != null ? item.Handle : IntPtr.Zero) { }

        internal DomItem(DomItem item, IntPtr handle)
        {
            domHandle = handle;
            if (item != null)
            {
                _parent = item._parent;
                // A typed wrapper around a ghost DomEntityCollection with handle zero also gets
                // handle zero, so it stays ghost and shares the child list and object type; a
                // wrapper over a different handle starts in engine mode.
                IsGhostMode = item.IsGhostMode && handle == item.Handle;
                if (IsGhostMode) { _ghostModeCollectionMap = item.GhostModeCollectionMap; InternalObjectType = item.InternalObjectType; }
            }
        }

        /// <summary>Handle of the engine object.</summary>
        public IntPtr Handle { get { return domHandle; } }

        /// <summary>The ListLabel instance this object belongs to.</summary>
        public ListLabel Parent { get { return _parent; } }

        internal bool IsGhostMode { get; set; }

        internal List<DomItem> GhostModeCollectionMap
        {
            get { return _ghostModeCollectionMap ?? (_ghostModeCollectionMap = new List<DomItem>()); }
        }

        internal string InternalObjectType { get; set; }

        internal string InternalId
        {
            // Ghost objects are told apart by GetHashCode, engine objects by their handle value.
            get { return IsGhostMode ? GetHashCode().ToString() : domHandle.ToString(); }
        }

        internal void SetParentComponent(ListLabel parent) { _parent = parent; }

        internal ListLabel GetParentComponent() { return _parent; }

        internal int ItemCount { get { return IsGhostMode ? GhostModeCollectionMap.Count : LlCore.LlDomGetSubObjectCount(domHandle); } }

        internal DomItem this[int index]
        {
            // In ghost mode the stored child itself is returned; otherwise each call wraps the
            // engine sub-object in a new DomEntityCollection, so two reads of one index give
            // distinct wrappers over the same handle.
            get { return IsGhostMode ? GhostModeCollectionMap[index] : Child(LlCore.LlDomGetSubObject(domHandle, index)); }
        }

        /// <summary>A sub-object; handed out as a DomEntityCollection, since callers cast collection objects to it.</summary>
        private DomItem Child(IntPtr handle)
        {
            return new DomEntityCollection(this, handle);
        }

        internal DomItem CreateSubobject(int index, string objectType)
        {
            // The requested type is recorded on the new wrapper as InternalObjectType, next to the
            // handle the engine returned.
            var item = Child(LlCore.LlDomCreateSubObject(domHandle, index, objectType));
            item.InternalObjectType = objectType;
            return item;
        }

        internal void MoveSubobject(int position, int delta) { LlCore.LlDomMoveSubObject(domHandle, position, delta); }

        internal DomItem GetObject(string name) { return GetObject(name, false); }

        internal DomItem GetObject(string name, bool throwException)
        {
            if (IsGhostMode)
            {
                // No engine lookup in ghost mode: each call returns a fresh ghost collection with
                // handle zero, typed by the requested name and holding its own empty property
                // store.
                return new DomEntityCollection(this, IntPtr.Zero) { IsGhostMode = true, InternalObjectType = name };
            }
            return Child(LlCore.LlDomGetObject(domHandle, name, throwException));
        }

        internal void ReplaceObject(string name, DomItem value)
        {
            // A null value leaves the sub-object untouched; otherwise the sub-object returned by
            // GetObject takes the values through its CopyFrom.
            if (value != null) GetObject(name).CopyFrom(value);
        }

        public string GetProperty(string propertyName) { return GetProperty(propertyName, true); }

        public string GetProperty(string propertyName, bool throwException)
        {
            if (IsGhostMode)
            {
                string v;
                // An unset ghost property reads as an empty string whatever throwException says.
                return _ghostProperties.TryGetValue(propertyName, out v) ? v : string.Empty;
            }
            return LlCore.LlDomGetProperty(domHandle, GetLlPropertyNameFromPropertyName(propertyName), throwException);
        }

        public void SetProperty(string propertyName, string value)
        {
            // Ghost writes overwrite any earlier value and never reach the engine.
            if (IsGhostMode) { _ghostProperties[propertyName] = value; return; }
            LlCore.LlDomSetProperty(domHandle, GetLlPropertyNameFromPropertyName(propertyName), value);
        }

        /// <summary>
        /// Ghost objects report no sub-object by name.
        /// </summary>
        internal bool ObjectExists(string objectName) { return !IsGhostMode && LlCore.ObjectExists(domHandle, objectName); }

        /// <summary>True when the property still has the value the engine gave it (it was never set).</summary>
        internal bool PropertyHasDefaultValue(string propertyName) { return !PropertyExists(propertyName); }

        public virtual bool PropertyExists(string propertyName)
        {
            return IsGhostMode ? _ghostProperties.ContainsKey(propertyName) : LlCore.PropertyExists(domHandle, GetLlPropertyNameFromPropertyName(propertyName));
        }

        /// <summary>Copies the properties of another object of the same kind.</summary>
        public virtual void CopyFrom(DomItem source, bool ignoreCollections = false, bool overwriteInternalId = false, bool forceSaveInvalidFormula = false)
        {
            // Only public string properties that are readable, writable, non-indexed and declared
            // below DomItem are copied; each is read from source through the same PropertyInfo, so
            // source must be an instance of that property's declaring type.
            foreach (var p in GetType().GetProperties())
            {
                if (p.PropertyType == typeof(string) && p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && p.DeclaringType != typeof(DomItem))
                {
                    p.SetValue(this, p.GetValue(source, null), null);
                }
            }
        }

        internal virtual void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
        {
            foreach (var p in GetType().GetProperties())
            {
                // Same selection as CopyFrom without the declaring-type test, narrowed further by
                // GenerateCodeForProperty; prefix names the generated variable that WriteValue
                // assigns through.
                if (p.PropertyType == typeof(string) && p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0 && GenerateCodeForProperty(p.Name))
                {
                    ListLabelCodeDomHelper.WriteValue(method, p, p.GetValue(this, null), prefix);
                }
            }
        }

        /// <summary>
        /// Neutral defaults: every property gets code, names map to themselves, and categories,
        /// editors and value lists stay empty or null unless a subclass overrides them.
        /// </summary>
        internal virtual bool GenerateCodeForProperty(string propertyName) { return true; }
        internal virtual string GetLlPropertyNameFromPropertyName(string propertyName) { return propertyName; }
        internal virtual string GetPath(string propertyName) { return propertyName; }
        internal virtual string GetPropertyAliasForContents(string propertyName) { return null; }
        internal virtual string GetPropertyCategory(string propertyName, string categoryType = "Category") { return string.Empty; }
        internal virtual string GetPropertyEditorName(string propertyName) { return string.Empty; }
        internal virtual string GetPropertyNameLocalized(string propertyName) { return propertyName; }
        internal virtual Dictionary<string, string> GetPropertyValues(string propertyName) { return null; }
        internal virtual bool? GetPropertyWillRequireVirtPropForEditor(string propertyName, bool nullSafe = true) { return null; }
        internal virtual string ModifyGroupName(string propertyName, string groupName) { return groupName; }

        public override string ToString() { return GetType().ToString(); }
    }
}
