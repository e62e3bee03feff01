/*
 * Provides the shared base for report DOM objects: it either creates and registers a new DOM item
 * in an object collection or wraps an existing one, records the object type name, and exposes the
 * properties its subclasses share, such as name, position, layer, conditions and linking. Linking
 * copies another object's UUID into LinkUUID and encodes the link behaviour as an integer in
 * LinkMode. Several optional properties are read defensively, returning an empty string or null
 * when the object does not support them, and their setters ignore the same failures.
 */
namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.CodeDom;
    using System.ComponentModel;
    using System.Reflection;
    using System.Runtime.CompilerServices;

    public class ObjectBase : DomItem
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        internal ObjectBase()
        {
        }

        /// <summary>
        /// Creates the DOM item first and takes its handle and parent, then inserts this wrapper at
        /// the same index, so the wrapper enters the collection already bound to the new item;
        /// InternalObjectType is recorded last.
        /// </summary>
        protected ObjectBase(string objType, CollectionObjectBases objectCollection, int index)
        {
            DomItem item = objectCollection.NewItem(index, objType);
            this.domHandle = item.Handle;
            base.SetParentComponent(item.Parent);
            objectCollection.Insert(index, this);
            base.InternalObjectType = objType;
        }

        internal ObjectBase(string objectType, DomItem item) : base(item)
        {
            base.InternalObjectType = objectType;
        }

        /// <summary>
        /// Unlinking only clears LinkUUID; LinkMode keeps whatever value it had.
        /// </summary>
        public void Unlink()
        {
            this.LinkUUID = string.Empty;
        }

        /// <summary>
        /// Links to the parent by UUID with LinkMode 0, replacing any previous mode.
        /// </summary>
        public void LinkTo(ObjectBase parentObject)
        {
            this.LinkUUID = parentObject.UUID;
            this.LinkMode = 0;
        }

        /// <summary>
        /// Vertical-only link: horizontal link and size adaptation are passed as None.
        /// </summary>
        public void LinkTo(ObjectBase parentObject, LlDomVerticalLinkType verticalLinkType, LlDomVerticalSizeAdaptionType verticalSizeAdaptionType)
        {
            this.LinkTo(parentObject, verticalLinkType, verticalSizeAdaptionType, LlDomHorizontalLinkType.None, LlDomHorizontalSizeAdaptionType.None);
        }

        public void LinkTo(ObjectBase parentObject, LlDomVerticalLinkType verticalLinkType, LlDomVerticalSizeAdaptionType verticalSizeAdaptionType, LlDomHorizontalLinkType horizontalLinkType, LlDomHorizontalSizeAdaptionType horizontalSizeAdaptionType)
        {
            this.LinkUUID = parentObject.UUID;
            // The four enum values are merged with bitwise OR into one integer, and the parts can
            // only be told apart again if their values use distinct bits.
            this.LinkMode = ((int) verticalLinkType) | (((int) verticalSizeAdaptionType) | (((int) horizontalLinkType) | ((int) horizontalSizeAdaptionType)));
        }

        /// <summary>
        /// Stores the given integer unchanged as the link mode.
        /// </summary>
        public void LinkTo(ObjectBase parentObject, int linkMode)
        {
            this.LinkUUID = parentObject.UUID;
            this.LinkMode = linkMode;
        }

        /// <summary>
        /// UUID is left out of generated code; every other property name falls back to the DomItem
        /// decision.
        /// </summary>
        internal override bool GenerateCodeForProperty(string propertyName)
        {
            if (propertyName == "UUID")
            {
                return false;
            }
            return base.GenerateCodeForProperty(propertyName);
        }

        /// <summary>
        /// Passes the DOM handle and target file name to LlCore.LlDomRenderObject; nothing is
        /// returned and no result is checked here.
        /// </summary>
        internal void RenderAsSvg(string fileName)
        {
            LlCore.LlDomRenderObject(base.Handle, fileName);
        }

        public string BreakBefore
        {
            get
            {
                // BreakBefore reads as an empty string when the object rejects it with either LL
                // exception, and writes are dropped in the same cases.
                try
                {
                    return this.GetProperty("BreakBefore");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return string.Empty;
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
                    this.SetProperty("BreakBefore", value);
                }
                catch (LL_InvalidOperation_Exception)
                {
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        public string Condition
        {
            get
            {
                // Condition uses the same tolerant pattern: an empty string on an unsupported read
                // and an ignored write.
                try
                {
                    return this.GetProperty("Condition");
                }
                catch (LL_InvalidOperation_Exception)
                {
                    return string.Empty;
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
                    this.SetProperty("Condition", value);
                }
                catch (LL_InvalidOperation_Exception)
                {
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        public string IssueCondition
        {
            get
            {
                // Unlike Condition, the read passes false as a second argument to GetProperty and
                // catches nothing here; only the setter swallows the two LL exceptions.
                return this.GetProperty("IssueCondition", false);
            }
            set
            {
                try
                {
                    this.SetProperty("IssueCondition", value);
                }
                catch (LL_InvalidOperation_Exception)
                {
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        public string Locked
        {
            get
            {
                // This property splits its handling the same way as IssueCondition: a two-argument
                // GetProperty read and a setter that ignores both LL exceptions.
                return this.GetProperty("Locked", false);
            }
            set
            {
                try
                {
                    this.SetProperty("Locked", value);
                }
                catch (LL_InvalidOperation_Exception)
                {
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        public PropertyBookmark Bookmark
        {
            get
            {
                // Returns null when the object has no Bookmark property, so callers must check
                // before use.
                try
                {
                    return new PropertyBookmark(base.GetObject("Bookmark"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public PropertyBookmark IndexBookmark
        {
            get
            {
                // Uses the same null fallback as Bookmark, for the IndexBookmark sub-object.
                try
                {
                    return new PropertyBookmark(base.GetObject("IndexBookmark"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public string ReadOnly
        {
            get
            {
                return this.GetProperty("ReadOnly");
            }
            set
            {
                this.SetProperty("ReadOnly", value);
            }
        }

        /// <summary>
        /// UUID is the value that LinkTo and SourceLinkTo copy into other objects' link fields.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string UUID
        {
            get
            {
                return this.GetProperty("UUID");
            }
            set
            {
                this.SetProperty("UUID", value);
            }
        }

        public string TemplateUUID =>
            this.GetProperty("TemplateUUID");

        /// <summary>
        /// Holds the UUID of the object this one is linked to; an empty string, as written by
        /// Unlink, means unlinked.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string LinkUUID
        {
            get
            {
                return this.GetProperty("LinkUUID");
            }
            set
            {
                this.SetProperty("LinkUUID", value);
            }
        }

        public int LayerId
        {
            get
            {
                // Convert.ToInt32 turns a null string into 0 and throws FormatException for
                // non-numeric text; the DOM property name is spelled LayerID.
                return Convert.ToInt32(this.GetProperty("LayerID"));
            }
            set
            {
                this.SetProperty("LayerID", value.ToString());
            }
        }

        public int GroupId
        {
            get
            {
                // Uses the same conversion as LayerId: null reads as 0 and non-numeric text
                // throws.
                return Convert.ToInt32(this.GetProperty("GroupID"));
            }
            set
            {
                this.SetProperty("GroupID", value.ToString());
            }
        }

        /// <summary>
        /// Holds the combined link flags written by the LinkTo overloads, stored as decimal text
        /// and parsed back on read.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public int LinkMode
        {
            get
            {
                return Convert.ToInt32(this.GetProperty("LinkMode"));
            }
            set
            {
                this.SetProperty("LinkMode", value.ToString());
            }
        }

        public string Name
        {
            get
            {
                return this.GetProperty("Name");
            }
            set
            {
                this.SetProperty("Name", value);
            }
        }

        public string Selected
        {
            get
            {
                return this.GetProperty("Selected");
            }
            set
            {
                this.SetProperty("Selected", value);
            }
        }

        internal string ObjectType =>
            this.GetProperty("ObjectType");

        internal string ObjectTypeLLX
        {
            get
            {
                // ObjectTypeLLX is read only for objects whose ObjectType is "LLX"; any other type
                // yields an empty string without querying it.
                if (this.ObjectType == "LLX")
                {
                    return this.GetProperty("ObjectTypeLLX");
                }
                return string.Empty;
            }
        }

        public PropertyRect Position =>
            new PropertyRect(base.GetObject("Position"));

        public PropertyAnimation Animation
        {
            get
            {
                // Returns null when the object lacks an Animation property.
                try
                {
                    return new PropertyAnimation(base.GetObject("Animation"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        public PropertyXhtmlAnimation XhtmlAnimation
        {
            get
            {
                try
                {
                    // The .NET name XhtmlAnimation maps to the DOM property "HTMLAnimation"; a
                    // missing property yields null.
                    return new PropertyXhtmlAnimation(base.GetObject("HTMLAnimation"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }
    }
}
