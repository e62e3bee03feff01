/*
 * Typed wrappers over DomItem expose report-definition settings by name. Each property getter and
 * setter forwards to GetProperty or SetProperty with a fixed key. Nested settings are reached by
 * wrapping the result of GetObject in another wrapper class. Button-action and output-formatter
 * classes share a base whose type code is written through the constructor, so a subclass instance
 * marks the wrapped item with its own kind. Table line collections are built lazily from GetObject
 * and cached per wrapper, while plain nested wrappers are recreated on each access. The formatter
 * base prefixes property names with its FormatterType for lookups, code generation and editor
 * metadata.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Diagnostics.CodeAnalysis;

namespace evrilix.Reporting.Dom
{
	#region PropertyInputEditVerification
	/// <summary>
	/// Holds a match pattern and a hint text as two plain string settings; values pass through
	/// without conversion or checking.
	/// </summary>
	public class PropertyInputEditVerification : DomItem
	{
		#region internal constructors
		internal PropertyInputEditVerification(DomItem item) : base(item) { }
		#endregion

		public string MatchPattern
		{
			get { return this.GetProperty("MatchPattern"); }
			set { this.SetProperty("MatchPattern", value); }
		}
		public string ValidationFailedHint
		{
			get { return this.GetProperty("ValidationFailedHint"); }
			set { this.SetProperty("ValidationFailedHint", value); }
		}
	}
	#endregion


	#region PropertyInputButtonActionBase
	/// <summary>
	/// Base for button actions. ActionType is stored under the key "Action", not "ActionType", and
	/// each subclass passes its own code to the two-argument constructor.
	/// </summary>
	public class PropertyInputButtonActionBase : DomItem
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionBase() { }
		internal PropertyInputButtonActionBase(string actionType, DomItem item) : base(item)
		{
			// The code is written only when the wrapped item holds a different value, so wrapping
			// an item that already has the right action leaves it untouched.
			if (ActionType != actionType)
				ActionType = actionType;
		}
		internal PropertyInputButtonActionBase(DomItem item) : base(item) { }
		#endregion

		public string ActionType
		{
			get { return this.GetProperty("Action"); }
			set { this.SetProperty("Action", value); }
		}

		/// <summary>
		/// Text is read with GetProperty's second argument set to false. A write to an item that
		/// lacks the key is dropped silently by catching LL_UnknownProperty_Exception rather than
		/// failing.
		/// </summary>
		public string Text { get { return this.GetProperty("Text", false); } set { try { this.SetProperty("Text", value); } catch (LL_UnknownProperty_Exception) { } } }
	}

	#endregion

	#region PropertyInputButtonActionSendTo
	public class PropertyInputButtonActionSendTo : PropertyInputButtonActionBase
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionSendTo() { }
		/// <summary>
		/// Reinterprets an existing action as this kind by writing code "0" into it; the sibling
		/// classes below do the same with "1", "2", "3" and "4".
		/// </summary>
		public PropertyInputButtonActionSendTo(PropertyInputButtonActionBase item) : base("0", item) { }
		#endregion

		/// <summary>
		/// The settings of this action use keys with a plain "SendTo" prefix, while the save-as and
		/// link actions use dotted keys such as "SaveAs.Filename".
		/// </summary>
		public string Format
		{
			get { return this.GetProperty("SendToFormat"); }
			set { this.SetProperty("SendToFormat", value); }
		}
		public string BCC
		{
			get { return this.GetProperty("SendToBCC"); }
			set { this.SetProperty("SendToBCC", value); }
		}
		public string Body
		{
			get { return this.GetProperty("SendToBody"); }
			set { this.SetProperty("SendToBody", value); }
		}
		public string CC
		{
			get { return this.GetProperty("SendToCC"); }
			set { this.SetProperty("SendToCC", value); }
		}
		public string ShowDialog
		{
			get { return this.GetProperty("SendToShowDialog"); }
			set { this.SetProperty("SendToShowDialog", value); }
		}
		public string Subject
		{
			get { return this.GetProperty("SendToSubject"); }
			set { this.SetProperty("SendToSubject", value); }
		}
		public string To
		{
			get { return this.GetProperty("SendToTo"); }
			set { this.SetProperty("SendToTo", value); }
		}
	}
	#endregion

	#region PropertyInputButtonActionSaveAs
	public class PropertyInputButtonActionSaveAs : PropertyInputButtonActionBase
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionSaveAs() { }
		public PropertyInputButtonActionSaveAs(PropertyInputButtonActionBase item) : base("1", item) { }
		#endregion

		public string Filename
		{
			get { return this.GetProperty("SaveAs.Filename"); }
			set { this.SetProperty("SaveAs.Filename", value); }
		}
		public string Format
		{
			get { return this.GetProperty("SaveAs.Format"); }
			set { this.SetProperty("SaveAs.Format", value); }
		}
		public string ShowDialog
		{
			get { return this.GetProperty("SaveAs.ShowDialog"); }
			set { this.SetProperty("SaveAs.ShowDialog", value); }
		}
	}
	#endregion

	#region PropertyInputButtonActionHttpPost
	public class PropertyInputButtonActionHttpPost : PropertyInputButtonActionBase
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionHttpPost() { }
		public PropertyInputButtonActionHttpPost(PropertyInputButtonActionBase item) : base("2", item) { }
		#endregion

		public string ExtraFields
		{
			get { return this.GetProperty("HTTPPostExtraFields"); }
			set { this.SetProperty("HTTPPostExtraFields", value); }
		}
		public string Url
		{
			get { return this.GetProperty("HTTPPostURL"); }
			set { this.SetProperty("HTTPPostURL", value); }
		}
	}
	#endregion

	#region PropertyInputButtonActionLink
	public class PropertyInputButtonActionLink : PropertyInputButtonActionBase
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionLink() { }
		public PropertyInputButtonActionLink(PropertyInputButtonActionBase item) : base("3", item) { }
		#endregion

		public string Url
		{
			get { return this.GetProperty("Link.URL"); }
			set { this.SetProperty("Link.URL", value); }
		}
	}
	#endregion

	#region PropertyInputButtonActionPdfSig
	public class PropertyInputButtonActionPdfSig : PropertyInputButtonActionBase
	{
		#region internal constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyInputButtonActionPdfSig() { }
		/// <summary>
		/// Adds no settings of its own; constructing it only sets action code "4" on the wrapped
		/// item.
		/// </summary>
		public PropertyInputButtonActionPdfSig(PropertyInputButtonActionBase item) : base("4", item) { }
		#endregion
	}
	#endregion




	#region PropertyFixedSize
	public class PropertyFixedSize : DomItem
	{
		#region internal constructors
		internal PropertyFixedSize(DomItem item) : base(item) { }
		#endregion

		/// <summary>
		/// Enabled and FillGap are stored and returned as raw strings, not parsed to bool.
		/// </summary>
		public string Enabled
		{
			get { return this.GetProperty("Enabled"); }
			set { this.SetProperty("Enabled", value); }
		}

		public string FillGap
		{
			get { return this.GetProperty("FillGap"); }
			set { this.SetProperty("FillGap", value); }
		}
	}
	#endregion
	#region PropertyFooterLinesOptions
	public class PropertyFooterLinesOptions : DomItem
	{
		#region internal constructors
		internal PropertyFooterLinesOptions(DomItem item) : base(item) { }
		#endregion
		/// <summary>
		/// A new wrapper is built on each read. If GetObject throws LL_UnknownProperty_Exception,
		/// the property yields null, so callers must check before use.
		/// </summary>
		public PropertyKeepTogether KeepTogether { get { try { return new PropertyKeepTogether(this.GetObject("KeepTogether")); } catch (LL_UnknownProperty_Exception) { return null; } } }
	}

	#endregion

	#region PropertyGroupFooterLinesOptions
	public class PropertyGroupFooterLinesOptions : DomItem
	{
		#region internal constructors
		internal PropertyGroupFooterLinesOptions(DomItem item) : base(item) { }
		#endregion
		public string AlsoOnEmptyGroup
		{
			get { return this.GetProperty("AlsoOnEmptyGroup"); }
			set { this.SetProperty("AlsoOnEmptyGroup", value); }
		}
		/// <summary>
		/// Unlike the footer and data options, which wrap KeepTogether as a PropertyKeepTogether
		/// object, group footers and headers read the same key as a plain string.
		/// </summary>
		public string KeepTogether
		{
			get { return this.GetProperty("KeepTogether"); }
			set { this.SetProperty("KeepTogether", value); }
		}
	}

	#endregion

	#region PropertyGroupHeaderLinesOptions
	public class PropertyGroupHeaderLinesOptions : DomItem
	{
		#region internal constructors
		internal PropertyGroupHeaderLinesOptions(DomItem item) : base(item) { }
		#endregion
		public string ConcatNextDataLine
		{
			get { return GetProperty("ConcatNextDataLine"); }
			set { SetProperty("ConcatNextDataLine", value); }
		}
		public string KeepTogether
		{
			get { return this.GetProperty("KeepTogether"); }
			set { this.SetProperty("KeepTogether", value); }
		}
	}

	#endregion

	#region PropertyDataLinesOptionsStaticTable
	public class PropertyDataLinesOptionsStaticTable : DomItem
	{
		#region internal constructors
		internal PropertyDataLinesOptionsStaticTable(DomItem item) : base(item) { }
		#endregion
		/// <summary>
		/// Same pattern as the footer options: a fresh wrapper on each read, or null when the
		/// object is unknown.
		/// </summary>
		public PropertyKeepTogether KeepTogether { get { try { return new PropertyKeepTogether(this.GetObject("KeepTogether")); } catch (LL_UnknownProperty_Exception) { return null; } } }

		/// <summary>
		/// Reads and writes the dotted key "KeepTogether.DataLine" directly on this item; a write
		/// to an item without it is ignored.
		/// </summary>
		public string KeepTogetherDataLine { get { return this.GetProperty("KeepTogether.DataLine", false); } set { try { this.SetProperty("KeepTogether.DataLine", value); } catch (LL_UnknownProperty_Exception) { } } }
	}

	#endregion

	#region PropertyDataLinesOptions
	public class PropertyDataLinesOptions : DomItem
	{
		#region internal constructors
		internal PropertyDataLinesOptions(DomItem item) : base(item) { }
		#endregion
		public PropertyKeepTogether KeepTogether { get { try { return new PropertyKeepTogether(this.GetObject("KeepTogether")); } catch (LL_UnknownProperty_Exception) { return null; } } }

		public string KeepTogetherDataLine { get { return this.GetProperty("KeepTogether.DataLine", false); } set { try { this.SetProperty("KeepTogether.DataLine", value); } catch (LL_UnknownProperty_Exception) { } } }
		/// <summary>
		/// Suppress and ForceSumCalculation follow the same pattern: the read passes false as the
		/// second argument, and writes to unknown keys are no-ops.
		/// </summary>
		public string Suppress { get { return this.GetProperty("Suppress", false); } set { try { this.SetProperty("Suppress", value); } catch (LL_UnknownProperty_Exception) { } } }
		public string ForceSumCalculation { get { return this.GetProperty("ForceSumCalculation", false); } set { try { this.SetProperty("ForceSumCalculation", value); } catch (LL_UnknownProperty_Exception) { } } }

		/// <summary>
		/// The zebra setting is wrapped as PropertyFillingExt and is null when the item does not
		/// know the object.
		/// </summary>
		public PropertyFillingExt ZebraPattern { get { try { return new PropertyFillingExt(this.GetObject("ZebraPattern")); } catch (LL_UnknownProperty_Exception) { return null; } } }

	}

	#endregion

	#region PropertyKeepTogether
	public class PropertyKeepTogether : DomItem
	{
		#region internal constructors
		internal PropertyKeepTogether(DomItem item) : base(item) { }
		#endregion
		/// <summary>
		/// Any stored value other than the exact string "True", including null or "true", reads as
		/// false. Writes always store "True" or "False".
		/// </summary>
		public bool DataLineDefinitions
		{
			get { return this.GetProperty("DataLineDefinitions") == "True"; }
			set { this.SetProperty("DataLineDefinitions", value ? "True" : "False"); }
		}

		public bool IndexedGroups
		{
			get { return this.GetProperty("IndexedGroups") == "True"; }
			set { this.SetProperty("IndexedGroups", value ? "True" : "False"); }
		}
	}

	#endregion

	#region PropertyLineOptionsStaticTable
	public class PropertyLineOptionsStaticTable : DomItem
	{
		#region internal constructors
		internal PropertyLineOptionsStaticTable(DomItem item) : base(item) { }
		#endregion
		/// <summary>
		/// There is no catch here, so an unknown "Data" object lets LL_UnknownProperty_Exception
		/// reach the caller.
		/// </summary>
		public PropertyDataLinesOptionsStaticTable Data { get { return new PropertyDataLinesOptionsStaticTable(this.GetObject("Data")); } }
	}

	#endregion

	#region PropertyLineOptions
	public class PropertyLineOptions : DomItem
	{
		#region internal constructors
		internal PropertyLineOptions(DomItem item) : base(item) { }
		#endregion

		/// <summary>
		/// Each of these four accessors wraps GetObject anew on every read, with no caching and no
		/// catch for unknown properties.
		/// </summary>
		public PropertyFooterLinesOptions Footer { get { return new PropertyFooterLinesOptions(this.GetObject("Footer")); } }

		public PropertyGroupFooterLinesOptions GroupFooter { get { return new PropertyGroupFooterLinesOptions(this.GetObject("GroupFooter")); } }

		public PropertyGroupHeaderLinesOptions GroupHeader { get { return new PropertyGroupHeaderLinesOptions(this.GetObject("GroupHeader")); } }

		public PropertyDataLinesOptions Data { get { return new PropertyDataLinesOptions(this.GetObject("Data")); } }
	}

	#endregion

	#region PropertyTableLinesStaticTable
	public class PropertyTableLinesStaticTable : DomItem
	{
		#region private variables
		/// <summary>
		/// Cache for Data. It is set on first access and reused afterwards, so InitializeList runs
		/// only once per wrapper.
		/// </summary>
		private CollectionTableLinesData dataLineCollection;
		#endregion
		#region internal constructors
		internal PropertyTableLinesStaticTable(DomItem item) : base(item) { }
		#endregion


		#region Collections
		public CollectionTableLinesData Data
		{
			get
			{
				if (this.dataLineCollection == null)
				{
					// The cast throws InvalidCastException if GetObject returns something other
					// than a DomEntityCollection.
					this.dataLineCollection = new CollectionTableLinesData((DomEntityCollection)this.GetObject("Data"));
					this.dataLineCollection.InitializeList();
				}
				return this.dataLineCollection;
			}
		}

		#endregion
	}

	#endregion

	#region PropertyTableLines
	public class PropertyTableLines : DomItem
	{
		#region private variables
		/// <summary>
		/// Each collection is built on first access and cached. A failed lookup leaves its field
		/// null, so the next access tries again.
		/// </summary>
		private CollectionTableLinesData dataLineCollection;
		private CollectionTableLinesHeader headerLineCollection;
		private CollectionTableLinesGroupHeader groupHeaderLineCollection;
		private CollectionTableLinesGroupFooter groupFooterLineCollection;
		private CollectionTableLinesFooter footerLineCollection;
		#endregion
		#region internal constructors
		internal PropertyTableLines(DomItem item) : base(item) { }
		#endregion


		#region Collections
		public CollectionTableLinesData Data
		{
			get
			{
				if (this.dataLineCollection == null)
				{
					// Data has no catch, so an unknown property propagates to the caller. The
					// other four collections return null instead.
					this.dataLineCollection = new CollectionTableLinesData((DomEntityCollection)this.GetObject("Data"));
					this.dataLineCollection.InitializeList();
				}
				return this.dataLineCollection;
			}
		}

		public CollectionTableLinesHeader Header
		{
			get
			{
				try
				{
					if (this.headerLineCollection == null)
					{
						this.headerLineCollection = new CollectionTableLinesHeader((DomEntityCollection)this.GetObject("Header"));
						this.headerLineCollection.InitializeList();
					}
					return this.headerLineCollection;
				}
				catch (LL_UnknownProperty_Exception)
				{
					// Returning null skips the cache, so the lookup is repeated each time Header
					// is read on an item that lacks it; the same holds for the group and footer
					// collections.
					return null;
				}
			}
		}

		public CollectionTableLinesGroupHeader GroupHeader
		{
			get
			{
				try
				{
					if (this.groupHeaderLineCollection == null)
					{
						this.groupHeaderLineCollection = new CollectionTableLinesGroupHeader((DomEntityCollection)this.GetObject("GroupHeader"));
						this.groupHeaderLineCollection.InitializeList();
					}
					return this.groupHeaderLineCollection;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		public CollectionTableLinesGroupFooter GroupFooter
		{
			get
			{
				try
				{
					if (this.groupFooterLineCollection == null)
					{
						this.groupFooterLineCollection = new CollectionTableLinesGroupFooter((DomEntityCollection)this.GetObject("GroupFooter"));
						this.groupFooterLineCollection.InitializeList();
					}
					return this.groupFooterLineCollection;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		public CollectionTableLinesFooter Footer
		{
			get
			{
				try
				{
					if (this.footerLineCollection == null)
					{
						this.footerLineCollection = new CollectionTableLinesFooter((DomEntityCollection)this.GetObject("Footer"));
						this.footerLineCollection.InitializeList();
					}
					return this.footerLineCollection;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
		}

		#endregion
	}

	#endregion

	#region PropertyAlignmentHorizontal
	public class PropertyAlignmentHorizontal : DomItem
	{
		#region internal constructors
		internal PropertyAlignmentHorizontal(DomItem item) : base(item) { }
		#endregion

		public string Alignment
		{
			get { return this.GetProperty("Alignment"); }
			set { this.SetProperty("Alignment", value); }
		}
		public string DecimalPosition
		{
			get { return this.GetProperty("DecimalPosition"); }
			set { this.SetProperty("DecimalPosition", value); }
		}
	}

	#endregion

	#region PropertyReservedSpace
	public class PropertyReservedSpace : DomItem
	{
		#region internal constructors
		internal PropertyReservedSpace(DomItem item) : base(item) { }
		#endregion

		public string Left
		{
			get { return this.GetProperty("Left"); }
			set { this.SetProperty("Left", value); }
		}

		public string Top
		{
			get { return this.GetProperty("Top"); }
			set { this.SetProperty("Top", value); }
		}


		public string Right
		{
			get { return this.GetProperty("Right"); }
			set { this.SetProperty("Right", value); }
		}

		public string Bottom
		{
			get { return this.GetProperty("Bottom"); }
			set { this.SetProperty("Bottom", value); }
		}
		/// <summary>
		/// Writes the four margins in the order left, top, right, bottom, each as its
		/// int.ToString() text. For example, Set(10, 0, 10, 5) stores "10", "0", "10" and "5".
		/// </summary>
		public void Set(int left, int top, int right, int bottom)
		{
			Left = left.ToString();
			Top = top.ToString();
			Right = right.ToString();
			Bottom = bottom.ToString();
		}
	}
	#endregion

	#region PropertyOutputFormatterBase
	/// <summary>
	/// Base for formatter settings. FormatterType selects which prefixed property set applies, and
	/// every name-based lookup below is rewritten to "&lt;FormatterType&gt;.&lt;name&gt;" when the
	/// type is set.
	/// </summary>
	public class PropertyOutputFormatterBase : DomItem
	{
		#region properties
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string FormatterType
		{
			get { return this.GetProperty("FormatterType"); }
			set { this.SetProperty("FormatterType", value); }
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string SampleText
		{
			get { return this.GetProperty("SampleText"); }
			set { this.SetProperty("SampleText", value); }
		}
		#endregion
		#region public functions
		/// <summary>
		/// Checks the public properties of the runtime type by reflection, not the keys of the
		/// underlying item. A name matches either as is or with the FormatterType prefix. For
		/// example, with FormatterType "DATEDIFF", both "SampleText" and "DATEDIFF.SampleText"
		/// return true. FormatterType is read again for each property tested.
		/// </summary>
		public override bool PropertyExists(string propertyName)
		{
			return this.GetType().GetProperties().ToList().Any(p => p.Name == propertyName || (!string.IsNullOrEmpty(FormatterType) && FormatterType + "." + p.Name == propertyName));
		}
		#endregion
		#region internal functions
		internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			// Emits code only for a non-empty FormatterType other than "GENERIC"; otherwise
			// nothing is added to the method, not even the variable declaration.
			if (!string.IsNullOrEmpty(FormatterType) && FormatterType != "GENERIC")
			{
				string strObjName = Dom.ListLabelCodeDomHelper.GetObjectName(this, ref objectNames);

				//declare variable
				var varDec = Dom.ListLabelCodeDomHelper.DeclareVariables(ToString(), strObjName, prefix);
				method.Statements.Add(varDec);

				// Walks the runtime type's public properties, including the inherited
				// FormatterType and SampleText. Each property is checked under its prefixed key,
				// for example "DATEDIFF.SampleText".
				var properties = this.GetType().GetProperties();
				foreach (var info in properties)
				{
					var propName = FormatterType + "." + info.Name;
					if (this.PropertyExists(propName) || this.ObjectExists(propName))
					{
						// Read-only and write-only properties are passed over, since generated
						// code must both read the current value and assign it.
						if (info.CanWrite && info.CanRead)
						{
							try
							{
								if (this.PropertyExists(propName))
								{
									// Values still at their default are left out, so the generated
									// code assigns only settings that differ from it.
									if (!this.PropertyHasDefaultValue(propName))
									{
										var val = info.GetValue(this, null);
										Dom.ListLabelCodeDomHelper.WriteValue(method, info, val, strObjName);
									}
								}
							}
							catch (System.Reflection.TargetInvocationException)
							{
								// String properties that cannot be evaluated are skipped; all others are rethrown.
								if (info.PropertyType == typeof(string))
									continue;

								throw;
							}
						}
					}
				}
			}
		}
		#endregion

		#region public functions
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			// The formatter is switched only when the runtime types differ and the formatter types
			// also differ. Matching types, or a matching FormatterType, fall through to the base
			// copy.
			if (!Helper.ObjectsAreOfEqualType(source, this)
				&& (source as PropertyOutputFormatterBase).FormatterType != FormatterType)
			{
				// FormatterType is written before SafeFormatterCast is called, so the cast is made
				// from an item already carrying the source's formatter type. The copy then runs on
				// the cast result rather than on this instance.
				FormatterType = (source as PropertyOutputFormatterBase).FormatterType;

				var propType = Helper.SafeFormatterCast(this);

				propType.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
			}
			else
			{
				base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
			}
		}
		#endregion
		#region constructors
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyOutputFormatterBase() { }
		internal PropertyOutputFormatterBase(string formatterType, DomItem item) : base(item)
		{
			// As with button actions, FormatterType is written only when it differs from the value
			// already on the wrapped item.
			if (FormatterType != formatterType)
				FormatterType = formatterType;
		}
		internal PropertyOutputFormatterBase(DomItem item) : base(item) { }
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		internal PropertyOutputFormatterBase(string formatterType)
		{
			// Used without a wrapped item; the type is compared and set directly on this new
			// instance.
			if (FormatterType != formatterType)
				FormatterType = formatterType;
		}
		#endregion
		#region internal functions

		/// <summary>
		/// Each override below applies the same mapping before delegating. For DATEDIFF the name
		/// FormatType is looked up as FormatTemplate, and then the FormatterType prefix is added
		/// when set. For example, FormatterType "DATEDIFF" with "FormatType" goes to the base as
		/// "DATEDIFF.FormatTemplate"; with an empty FormatterType the name passes unchanged.
		/// </summary>
		internal override Dictionary<string, string> GetPropertyValues(string propertyName)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";


			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyValues(this.FormatterType + "." + propertyName);
			else
				return base.GetPropertyValues(propertyName);
		}

		internal override string GetPropertyEditorName(string propertyName)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyEditorName(this.FormatterType + "." + propertyName);
			else
				return base.GetPropertyEditorName(propertyName);
		}

		internal override string GetPropertyAliasForContents(string propertyName)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyAliasForContents(this.FormatterType + "." + propertyName);
			else
				return base.GetPropertyAliasForContents(propertyName);
		}

		/// <summary>
		/// Only the property name is remapped and prefixed; categoryType is forwarded as given.
		/// </summary>
		internal override string GetPropertyCategory(string propertyName, string categoryType = "Category")
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyCategory(this.FormatterType + "." + propertyName, categoryType);
			else
				return base.GetPropertyCategory(propertyName, categoryType);
		}

		internal override string GetPropertyNameLocalized(string propertyName)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyNameLocalized(this.FormatterType + "." + propertyName);
			else
				return base.GetPropertyNameLocalized(propertyName);
		}

		/// <summary>
		/// nullSafe is forwarded unchanged; the result comes from the base for the remapped,
		/// prefixed name.
		/// </summary>
		internal override bool? GetPropertyWillRequireVirtPropForEditor(string propertyName, bool nullSafe = true)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPropertyWillRequireVirtPropForEditor(this.FormatterType + "." + propertyName, nullSafe);
			else
				return base.GetPropertyWillRequireVirtPropForEditor(propertyName, nullSafe);
		}

		internal override string GetPath(string propertyName)
		{
			if (FormatterType == "DATEDIFF" && propertyName == "FormatType")
				propertyName = "FormatTemplate";

			if (!string.IsNullOrEmpty(this.FormatterType))
				return base.GetPath(this.FormatterType + "." + propertyName);
			else
				return base.GetPath(propertyName);
		}
		#endregion
	}

	/// <summary>
	/// Formatter with an empty type. Constructing it writes "" to FormatterType if the item holds
	/// anything else, so lookups drop the prefix and GenerateCode emits nothing.
	/// </summary>
	public class PropertyOutputFormatterNone : PropertyOutputFormatterBase
	{
		public PropertyOutputFormatterNone(PropertyOutputFormatterBase item) : this("", item) { }
		internal PropertyOutputFormatterNone(string formatterType, DomItem item) : base(formatterType, item) { }
	}
	#endregion

}
