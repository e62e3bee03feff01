namespace evrilix.Reporting.Dom
{
    using evrilix.Reporting;
    using System;
    using System.Drawing.Printing;

    /// <summary>
    /// Represents a report section with its access options and output properties.
    /// </summary>
    public class Region : DomItem
    {
        internal Region()
        {
        }

        internal Region(DomItem item)
            : base(item)
        {
        }


        /// <exclude />
        protected void Initialize(CollectionRegions regionCollection, int index)
        {
            int finalIndex = index;
            if (index >= regionCollection.Count) // is equals the count before new region getting added. So -1 indicates the last region index. 
                finalIndex = regionCollection.Count - 1;

            DomItem item = regionCollection.NewItem(finalIndex, "");
            this.domHandle = item.Handle;
            this.SetParentComponent(item.Parent);

            regionCollection.Insert(finalIndex, this);
        }

        
        /// <summary>
        /// Adds a new Region to the end of the given collection.
        /// </summary>
        /// <param name="regionCollection">The collection to be extended.</param>
        public Region(CollectionRegions regionCollection) : base(regionCollection.DomItem, IntPtr.Zero)
        {
            Initialize(regionCollection, regionCollection.Count);
        }

        
        /// <summary>
        /// Creates or retrieves a Region at the specified index.
        /// </summary>
        /// <param name="regionCollection">The collection to be extended.</param>
        /// <param name="index">The index to be used.</param>
        public Region(CollectionRegions regionCollection, int index) : base(regionCollection.DomItem, IntPtr.Zero)
        {
            Initialize(regionCollection, index);
        }

        /// <summary>
        ///	Gets/sets whether data should be collated independently of nested lists.
        ///	<para>Possible values: Yes, No.</para>
        /// </summary>
        /// <remarks>Setting this property to 
        /// uppercase("LL_YES") for large amounts of data improves printing performance.</remarks>
        public string Collate
        {
            get { return GetProperty("Collate"); }
            set { SetProperty("Collate", value); }
        }

        /// <summary>
        ///	Gets whether this region is suitable for standard arrangement.
        /// </summary>
        public string IsStandardRegion
        {
            get
            {
                try
                {
                    return GetProperty("IsStandardRegion");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }
        }

        /// <summary>
        ///	Gets/sets whether this Region will be used for output. 
        ///	</summary>
        public string UseForOutput
        {
            get
            {
				try
				{
					return GetProperty("UseForOutput");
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
                    SetProperty("UseForOutput", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
                catch (LL_Expression_Exception)
                {
                }
            }
        }

        /// <summary>
        ///	Gets/sets a boolean expression that determines whether a ReportElementAssociationsRegion object will be output.
        /// </summary>
        public string Condition
        {
            get { return GetProperty("Condition", false); }
            set
            {
                try
                {
                    SetProperty("Condition", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// Gets/sets the number of identical copies to be output.
        /// </summary>
        public string Copies
        {
            get { return GetProperty("Copies"); }
            set { SetProperty("Copies", value); }
        }

        /// <summary>
        ///	Gets/sets the device name and the printer properties (analogous to the Windows Devmode structure).
        ///	<para>The specification of the Devmode (physical printer features) is stated in a string 
        ///	in the Devmode property in the same way as it can be used inside 
        ///	the print command (1/2 inch tray). For this, you have to convert the binary Devmode structure as returned from the sprinter.DriverData 
        ///	method into a heaxadecimal string.</para>
        /// </summary>
        public PropertyDevice Device
        {
            get { return new PropertyDevice(GetObject("Device")); }
        }

        /// <summary>
        /// Gets/sets whether and how duplex printing should be carried out.
        /// </summary>
        public string Duplex
        {
            get { return GetProperty("Duplex"); }
            set { SetProperty("Duplex", value); }
        }

        /// <summary>
        ///	Gets/sets whether output on the Region should be scaled or clipped if drawn beyond the 
        ///	printable area of a page.
        ///	<para>Possible values: CLIP, SCALE, FIXED, or Default.</para>
        /// </summary>
        /// <remarks>This property is inherited to nested DesignerFramework.DesignerDomObject objects.</remarks>
        public string FitPage
        {
            get { return GetProperty("FitPage"); }
            set { SetProperty("FitPage", value); }
        }

        /// <summary>
        ///	Gets/sets the standard paper size for this Region in case DesignerFramework.DesignerDomObject has an invalid Devmode setting.
        ///	<para>Possible values are: Default, Letter, LetterSmall, Tabloid, Ledger, Legal, Statement, Executive, A3, A4, A4Small, A5, B4, B5, Folio, Quarto,
        /// 10x14, 11x17, Note, Env_9, Env_10, Env_11,Env_12, Env_14, Env_DL, Env_C5, Env_C3, Env_C4, Env_C6, Env_C65, Env_B4, Env_B5, Env_B6, Env_Italy, Env_Monarch,
        /// Env_Personal, FanfoldUS, FanfoldStdGerman, FanfoldLegalGerman.</para>
        /// </summary>
        public string ForcePaperFormat
        {
            get { return GetProperty("ForcePaperFormat"); }
            set { SetProperty("ForcePaperFormat", value); }
        }

        /// <summary>
        ///	Returns the Layout PropertyLayout object from the project itself.
        /// </summary>
        public PropertyLayout Layout
        {
            get
            {
                try
                {
                    return new PropertyLayout(GetObject("Layout"));
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
            }
        }

        /// <summary>
        ///	Gets/sets the name and file path of a report region file to be output.
        /// </summary>
        /// <remarks>If DesignerFramework.DesignerDomObject.Name is an empty string, no other Region object in a collection of Region objects 
        /// will be output on the page. If a Region has no name, print output is generated exclusively with this region.</remarks>
        public string Name
        {
            get
            {
                try
                {
                    return GetProperty("Name");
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
                    SetProperty("Name", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        ///	Gets/sets the paper properties (Physical Paper Properties/Mechanical Aspect).
        ///	<para>These properties ensure an exact adjustment to the physical printer. 
        ///	If they are not explicitly used, the data should remain in the printer driver's 
        ///	Devmode in the Device child object. If the specified tray is different from the one which 
        ///	is selected in the printer properties, the tray is which is selected in the printer properties 
        ///	will be overridden and the selection is made via a simple selection command.</para>
        /// </summary>
        public PropertyPaper Paper
        {
            get { return new PropertyPaper(GetObject("Paper")); }
        }

        /// <summary>
        /// Gets/sets the Devmode to the printer and paper settings from an object's System.Drawing.Printing.PrinterSettings contents.
        /// </summary>
        /// <param name="printerSettings">The settings for a specific printer.</param>
        public void Set(PrinterSettings printerSettings)
        {
            Set(printerSettings, null);
        }

        /// <summary>
        /// Gets/sets the Devmode to the printer and paper settings from a System.Drawing.Printing.PrinterSettings and
        /// System.Drawing.Printing.PageSettings specified contents.
        /// </summary>
        /// <param name="printerSettings">The settings for a specific printer.</param>
        /// <param name="pageSettings">The page settings for a specific printer and paper.</param>
        public void Set(PrinterSettings printerSettings, PageSettings pageSettings)
        {
            IntPtr devmodePointer;

            if (pageSettings != null)
                devmodePointer = printerSettings.GetHdevmode(pageSettings);
            else
                devmodePointer = printerSettings.GetHdevmode();


            this.Device.Name = ("'" + printerSettings.PrinterName + "'");

            IntPtr devmodeLockedPointer = NativeMethods.GlobalLock(devmodePointer);
            string devmode = LlCore.LlConvertBLOBToString(devmodeLockedPointer, (int)NativeMethods.GlobalSize(devmodePointer), true);
            NativeMethods.GlobalUnlock(devmodePointer);
            NativeMethods.GlobalFree(devmodePointer);

            this.Device.Devmode = devmode;
        }

        /// <summary>
        ///	Gets/sets which paper tray should be used if UsePhysicalPaper is set to uppercase(LL_NO).
        ///	<para>Possible values: Default, Upper, Lower, Middle, Manual, Envelope, EnvelopeManual, Auto, Tractor, SmallFormat,
        ///	LargeFormat, LargeCapacity, Cassette, FormSource, <b>or </b>the name of the source tray.</para>
        /// </summary>
        public string SourceTray
        {
            get
            {
                try
                {
                    return GetProperty("SourceTray");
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
                    SetProperty("SourceTray", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        ///	Gets/sets whether the physical paper properties should be checked before the report is printed.
        ///	<para>Possible values: Yes, No.</para>
        /// </summary>
        public string UsePhysicalPaper
        {
            get { return GetProperty("UsePhysicalPaper"); }
            set { SetProperty("UsePhysicalPaper", value); }
        }

        /// <summary>
        ///	Gets/sets whether the printer and paper settings to be saved in the project are open to change in the printer preview.
        /// </summary>
        public string ShowInPrintDialog
        {
            get
            {
                try
                {
                    return GetProperty("ShowInPrintDialog");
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
                    SetProperty("ShowInPrintDialog", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
