namespace evrilix.Reporting.Dom 
{
    /// <summary>Defines a collection of ObjectBase objects.
    /// </summary>
    /// <seealso cref="ObjectBase"/>
    public class CollectionObjectBases : DomCollectionBase<ObjectBase>
    {
        internal CollectionObjectBases() : base()
        {
        }

        internal CollectionObjectBases(DomItem item) : base(item)
        {
        }

        internal override void InitializeList()
        {
            this.Clear();
            var count = DomItem.ItemCount;
            for (int i = 0; i < count; i++)
            {
                ObjectBase temp = new ObjectBase(string.Empty, DomItem[i]);
                string sObjectType = temp.ObjectType;
                switch (sObjectType)
                {
                    case "Line":
                        temp = new ObjectLine(DomItem[i]);
                        break;
                    case "Rectangle":
                        temp = new ObjectRectangle(DomItem[i]);
                        break;
                    case "Ellipse":
                        temp = new ObjectEllipse(DomItem[i]);
                        break;
                    case "Drawing":
                        temp = new ObjectDrawing(DomItem[i]);
                        break;
                    case "Text":
                        temp = new ObjectText(DomItem[i]);
                        break;
                    case "Template":
                        temp = new ObjectTemplate(DomItem[i]);
                        break;
                    case "Barcode":
                        temp = new ObjectBarcode(DomItem[i]);
                        break;
                    case "RTFText":
                        temp = new ObjectRtf(DomItem[i]);
                        break;
                    case "Input":
                        switch (temp.GetProperty("InputObjectType", true))
                        {
                            case "0":
                                temp = new ObjectInputEdit(DomItem[i]);
                                break;
                            case "1":
                                temp = new ObjectInputCheckbox(DomItem[i]);
                                break;
                            case "2":
                                temp = new ObjectInputCombobox(DomItem[i]);
                                break;
                            case "3":
                                temp = new ObjectInputButton(DomItem[i]);
                                break;
                        }
                        break;
                    case "LLX":
                        {
                            switch (temp.ObjectTypeLLX)
                            {
                                case "LlHTMLObject":
                                    temp = new ObjectHtml(DomItem[i]);
                                    break;
                                case "OLECONT":
                                    temp = new ExtensionObject(temp.Name, DomItem[i]);
                                    break;
                                case "LLCheckbox":
                                    temp = new ObjectCheckbox(DomItem[i]);
                                    break;
                                    default:
                                    temp = new ExtensionObject(temp.ObjectTypeLLX, DomItem[i]);
                                    break;
                            }
                        }
                        break;
                    case "ReportContainer":
                        temp = new ObjectReportContainer(DomItem[i]);
                        break;
                    case "Crosstab":
                        temp = new ObjectCrosstab(DomItem[i]);
                        break;
                    case "Chart":
                        temp = new ObjectChart(DomItem[i]);
                        break;
                    case "Gauge":
                        temp = new ObjectGauge(DomItem[i]);
                        break;
                    case "PDF":
                        temp = new ObjectPdf(DomItem[i]);
                        break;
                    case "DataGraphic":
                        temp = new ObjectDataGraphic(DomItem[i]);
                        break;
                    default:
                        temp = new ObjectBase(string.Empty,DomItem[i]);
                        break;
                }
                this.Insert(i, temp);
            }
        }

        protected ObjectBase GetObject(string objectName)
        {
            foreach (ObjectBase t in this)
            {
                if (t.Name == objectName) return t;
            }
            return null;
        }

        /// <summary>
        /// Returns the object "objectName" from the Objects collection.
        /// </summary>
        /// <param name="objectName">Name of the object</param>
        public ObjectBase this[string objectName]
        {
            get { return GetObject(objectName); }
        }

        internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, ref System.Collections.Hashtable objectNames)
        {
            base.GenerateCode(method, prefix, ref objectNames);

            if (objectNames != null)
            {
                foreach (ObjectBase item in this)
                {
                    if (!string.IsNullOrEmpty(item.LinkUUID))
                    {
                        // Create link commands
                        object objName = ListLabelCodeDomHelper.GetObjectNameFromID(ref objectNames, item.UUID);
                        object linkName = ListLabelCodeDomHelper.GetObjectNameFromID(ref objectNames, item.LinkUUID);
                        int linkMode = this.GetLinkMode(item.LinkUUID);
                        if ((objName != null) && (linkName != null) && (linkMode >= 0))
                        {
                            ListLabelCodeDomHelper.WriteLinkToMethod(method, objName, linkName, linkMode);
                        }
                    }
                }
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public override void CopyFrom(DomCollectionBase<ObjectBase> source, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            if (!Helper.ObjectsAreOfEqualType(this, source))
                throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

            if (this.Count != 0)
                this.Clear();

            int counter = 0;

            for (int i = 0; i < source.Count; i++)
            {
                ObjectBase sourceItem = (ObjectBase)source.GetItem(i);
                if (sourceItem.LayerId < 1000000) // Skip "_general" layer items
                {
                    NewItem(counter, sourceItem.InternalObjectType);
                    counter++;
                }
            }

            InitializeList();
            counter = 0;
                    
            for (int i = 0; i < source.Count; i++)
            {
                ObjectBase sourceItem = (ObjectBase)source.GetItem(i);
                if (sourceItem.LayerId < 1000000) // Skip "_general" layer items
                {
                    GetItem(counter).CopyFrom(source.GetItem(i), false, overwriteInternalId, forceSaveInvalidFormula);
                    counter++;
                }
            }
        }

        internal int GetLinkMode(string linkUUID)
        {
            int linkMode = -1;
            foreach (ObjectBase item in this)
            {
                if (item.UUID == linkUUID)
                {
                    linkMode = item.LinkMode;
                    break;
                }
            }
            return linkMode;
        }

        #region "Methods"

        /// <summary>
        /// Adds a new barcode to the collection.
        /// </summary>
        /// <returns>The new barcode object</returns>
        /// <seealso cref="ObjectBarcode"/>
        public ObjectBarcode AddNewBarcode()
        {
            return AddNewBarcode(this.Count);
        }


        /// <summary>
        /// Adds a new barcode to the collection.
        /// </summary>
        /// <returns>The new barcode object</returns>
        /// <seealso cref="ObjectBarcode"/>
        public ObjectBarcode AddNewBarcode(int index)
        {
            return new ObjectBarcode(this, index);
        }

        /// <summary>Adds a new Checkbox object to the collection.
        /// </summary>
        /// <returns>The new Checkbox object</returns>
        /// <seealso cref="ObjectCheckbox"/>
        public ObjectCheckbox AddNewCheckbox()
        {
            return AddNewCheckbox(this.Count);
        }

        /// <summary>
        /// Adds a new Checkbox object to the collection.
        /// </summary>
        /// <returns>The new Checkbox object</returns>
        /// <seealso cref="ObjectCheckbox"/>
        public ObjectCheckbox AddNewCheckbox(int index)
        {
            return new ObjectCheckbox(this, index);
        }

        /// <summary>Adds a new ellipse object to the collection.
        /// </summary>
        /// <returns>The new ellipse object</returns>
        /// <seealso cref="ObjectEllipse"/>
        public ObjectEllipse AddNewEllipse()
        {
            return new ObjectEllipse(this);
        }

        /// <summary>
        /// Adds a new ellipse object to the collection.
        /// </summary>
        /// <returns>The new ellipse object</returns>
        /// <seealso cref="ObjectEllipse"/>
        public ObjectEllipse AddNewEllipse(int index)
        {
            return new ObjectEllipse(this, index);
        }

        /// <summary>Adds a new drawing object to the collection.
        /// </summary>
        /// <returns>The new drawing object</returns>
        /// <seealso cref="ObjectDrawing"/>
        public ObjectDrawing AddNewDrawing()
        {
            return new ObjectDrawing(this);
        }

        /// <summary>Adds a new drawing object to the collection.
        /// </summary>
        /// <returns>The new drawing object</returns>
        /// <seealso cref="ObjectDrawing"/>
        public ObjectDrawing AddNewDrawing(int index)
        {
            return new ObjectDrawing(this, index);
        }

        /// <summary>Adds a new HTML object to the collection.
        /// </summary>
        /// <returns>The new HTML object</returns>
        /// <seealso cref="ObjectHtml"/>
        public ObjectHtml AddNewHtml()
        {
            return new ObjectHtml(this);
        }

        /// <summary>Adds a new HTML object to the collection.
        /// </summary>
        /// <returns>The new HTML object</returns>
        /// <seealso cref="ObjectHtml"/>
        public ObjectHtml AddNewHtml(int index)
        {
            return new ObjectHtml(this, index);
        }

        /// <summary>Adds a new ObjectInputButton to the collection.
        /// </summary>
        /// <returns>The new ObjectInputButton object</returns>
        /// <seealso cref="ObjectInputButton"/>
        public ObjectInputButton AddNewInputButton()
        {
            return new ObjectInputButton(this);
        }

        /// <summary>Adds a new ObjectInputButton to the collection.
        /// </summary>
        /// <returns>The new ObjectInputButton object</returns>
        /// <seealso cref="ObjectInputButton"/>
        public ObjectInputButton AddNewInputButton(int index)
        {
            return new ObjectInputButton(this, index);
        }

        /// <summary>Adds a new ObjectInputCheckbox to the collection.
        /// </summary>
        /// <returns>The new ObjectInputCheckbox object</returns>
        /// <seealso cref="ObjectInputCheckbox"/>
        public ObjectInputCheckbox AddNewInputCheckbox()
        {
            return new ObjectInputCheckbox(this);
        }

        /// <summary>Adds a new ObjectInputCheckbox to the collection.
        /// </summary>
        /// <returns>The new ObjectInputCheckbox object</returns>
        /// <seealso cref="ObjectInputCheckbox"/>
        public ObjectInputCheckbox AddNewInputCheckbox(int index)
        {
            return new ObjectInputCheckbox(this, index);
        }

        /// <summary>Adds a new ObjectInputCombobox to the collection.
        /// </summary>
        /// <returns>The new ObjectInputCombobox object</returns>
        /// <seealso cref="ObjectInputCombobox"/>
        public ObjectInputCombobox AddNewInputCombobox()
        {
            return new ObjectInputCombobox(this);
        }

        /// <summary>Adds a new ObjectInputCombobox to the collection.
        /// </summary>
        /// <returns>The new ObjectInputCombobox object</returns>
        /// <seealso cref="ObjectInputCombobox"/>
        public ObjectInputCombobox AddNewInputCombobox(int index)
        {
            return new ObjectInputCombobox(this, index);
        }

        /// <summary>Adds a new ObjectInputEdit to the collection.
        /// </summary>
        /// <returns>The new ObjectInputEdit object</returns>
        /// <seealso cref="ObjectInputEdit"/>
        public ObjectInputEdit AddNewInputEdit()
        {
            return new ObjectInputEdit(this);
        }

        /// <summary>Adds a new ObjectInputEdit to the collection.
        /// </summary>
        /// <returns>The new ObjectInputEdit object</returns>
        /// <seealso cref="ObjectInputEdit"/>
        public ObjectInputEdit AddNewInputEdit(int index)
        {
            return new ObjectInputEdit(this, index);
        }

        /// <summary>Adds a new line object to the collection.
        /// </summary>
        /// <returns>The new line object</returns>
        /// <seealso cref="ObjectLine"/>
        public ObjectLine AddNewLine()
        {
            return new ObjectLine(this);
        }

        /// <summary>Adds a new line object to the collection.
        /// </summary>
        /// <returns>The new line object</returns>
        /// <seealso cref="ObjectLine"/>
        public ObjectLine AddNewLine(int index)
        {
            return new ObjectLine(this, index);
        }

        /// <summary>Adds a new Rectangle object to the collection.
        /// </summary>
        /// <returns>The new Rectangle object</returns>
        /// <seealso cref="ObjectRectangle"/>
        public ObjectRectangle AddNewRectangle()
        {
            return new ObjectRectangle(this);
        }

        /// <summary>
        /// Adds a new Rectangle object to the collection.
        /// </summary>
        /// <returns>The new Rectangle object</returns>
        /// <seealso cref="ObjectRectangle"/>
        public ObjectRectangle AddNewRectangle(int index)
        {
            return new ObjectRectangle(this, index);
        }

        /// <summary>Adds a new report container object to the collection.
        /// </summary>
        /// <returns>The new report container object</returns>
        /// <seealso cref="ObjectReportContainer"/>
        public ObjectReportContainer AddNewReportContainer()
        {
            return new ObjectReportContainer(this);
        }

        /// <summary>Adds a new report container object to the collection.
        /// </summary>
        /// <returns>The new report container object</returns>
        /// <seealso cref="ObjectReportContainer"/>
        public ObjectReportContainer AddNewReportContainer(int index)
        {
            return new ObjectReportContainer(this, index);
        }

        /// <summary>Adds a new rtf object to the collection.
        /// </summary>
        /// <returns>The new rtf object</returns>
        /// <seealso cref="ObjectRtf"/>
        public ObjectRtf AddNewRtf()
        {
            return new ObjectRtf(this);
        }

        /// <summary>Adds a new rtf object to the collection.
        /// </summary>
        /// <returns>The new rtf object</returns>
        /// <seealso cref="ObjectRtf"/>
        public ObjectRtf AddNewRtf(int index)
        {
            return new ObjectRtf(this, index);
        }

        /// <summary>Adds a new text object to the collection.
        /// </summary>
        /// <returns>The new text object</returns>
        /// <seealso cref="ObjectText"/>
        public ObjectText AddNewText()
        {
            return new ObjectText(this);
        }

        /// <summary>Adds a new text object to the collection.
        /// </summary>
        /// <returns>The new text object</returns>
        /// <seealso cref="ObjectText"/>
        public ObjectText AddNewText(int index)
        {
            return new ObjectText(this, index);
        }

        /// <summary>Adds a new template object to the collection.
        /// </summary>
        /// <returns>The new template object</returns>
        /// <seealso cref="ObjectTemplate"/>
        public ObjectTemplate AddNewTemplate()
        {
            return new ObjectTemplate(this);
        }

        /// <summary>Adds a new template object to the collection.
        /// </summary>
        /// <returns>The new template object</returns>
        /// <seealso cref="ObjectTemplate"/>
        public ObjectTemplate AddNewTemplate(int index)
        {
            return new ObjectTemplate(this, index);
        }

        /// <summary>
        /// Adds a new gauge object of type "gaugeType" to the collection.
        /// </summary>
        /// <param name="gaugeType">Gauge type</param>
        /// <returns>The new gauge object</returns>
        /// <seealso cref="ObjectGauge"/>
        public ObjectGauge AddNewGauge(LlDomGaugeType gaugeType)
        {
            return new ObjectGauge(gaugeType, this);
        }

        /// <summary>
        /// Adds a new gauge object of type "gaugeType" to the collection.
        /// </summary>
        /// <param name="gaugeType">Gauge type</param>
        /// <returns>The new gauge object</returns>
        /// <seealso cref="ObjectGauge"/>
        public ObjectGauge AddNewGauge(LlDomGaugeType gaugeType, int index)
        {
            return new ObjectGauge(gaugeType, this, index);
        }

        /// <summary>Adds a new data graphic object to the collection.
        /// </summary>
        /// <returns>The new data graphic object</returns>
        /// <seealso cref="ObjectDataGraphic"/>
        public ObjectDataGraphic AddNewDataGraphic()
        {
            return new ObjectDataGraphic(this);
        }

        /// <summary>Adds a new data graphic object to the collection.
        /// </summary>
        /// <returns>The new data graphic object</returns>
        /// <seealso cref="ObjectDataGraphic"/>
        public ObjectDataGraphic AddNewDataGraphic(int index)
        {
            return new ObjectDataGraphic(this, index);
        }

        /// <summary>Adds a new pdf object to the collection.
        /// </summary>
        /// <seealso cref="ObjectPdf"/>
        public ObjectPdf AddNewPdf()
        {
            return new ObjectPdf(this);
        }

        /// <summary>Adds a new pdf object to the collection at the given index.
        /// </summary>
        /// <param name="index">Insert index</param>
        /// <returns>The new pdf object</returns>
        /// <seealso cref="ObjectPdf"/>
        public ObjectPdf AddNewPdf(int index)
        {
            return new ObjectPdf(this, index);
        }
        #endregion
    }
}
