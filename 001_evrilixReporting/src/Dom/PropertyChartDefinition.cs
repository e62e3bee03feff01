/*
 * Exposes a chart's definition and its chart engine as wrappers over DOM properties and child
 * objects read through GetProperty and GetObject. Several accessors catch the engine's
 * invalid-operation or unknown-property exceptions and return null or an empty string, so callers
 * must handle those results. The engine constructors that take a chart type ask Helper for
 * matching ChartType, DataMode and Flat values (plus SubTypeIndex in the DOM-backed case) and
 * write only those that differ. GenerateCode emits CodeDOM statements that declare the engine
 * variable and recurse into a secondary value axis, and CopyFrom switches the engine type before
 * copying across differing engine classes.
 */
using System.ComponentModel;

namespace evrilix.Reporting.Dom
{
	/// <summary>
	/// DOM object that represents the chart definition of an chart.
	/// </summary>
	/// <remarks>
	/// <para>A chart definition (ListLabel.Definition) consists of all of the settings for a chart.</para>
	/// </remarks>
	public class PropertyChartDefinition : DomItem
	{
		/// <summary>
		/// Collection wrappers cached after the first access, so InitializeList runs only once per
		/// instance.
		/// </summary>
		private CollectionChartConditionalColors _conditionalColors;
		private CollectionManualLegend _manualLegends;


		/// <exclude />
		internal PropertyChartDefinition()
		{
		}


		internal PropertyChartDefinition(DomItem item) : base(item)
		{
		}



		/// <summary>
		/// Returns null when the property is unsupported for this chart. The setter does no such
		/// catching.
		/// </summary>
		public string TitlePosition
		{
			get										
			{
				try
				{
					return GetProperty("TitlePosition", true);
				}
				catch (LL_InvalidOperation_Exception)
				{
					return null;
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}
			set										{ SetProperty("TitlePosition", value); }
		}

		public PropertyBackground Background
		{
			get										
			{
				// A fresh wrapper is created on every read rather than cached.
				return new PropertyBackground(this.GetObject("Background", true));
			}
		}

		public PropertyChartEngineBase ChartEngine
		{
			get										
			{
				// The generic engine wrapper is passed through Helper.SafeChartEngineCast, and its
				// result is what callers receive.
				return Helper.SafeChartEngineCast(new PropertyChartEngineBase(this.GetObject("ChartEngine", true)));
			}
			internal set								{ this.ReplaceObject("ChartEngine", value); }
		}

		public PropertyChartColorArray Colors
		{
			get									
			{
                // In ghost mode the fetched object is cast with "as", so an object of another type
                // yields null instead of an exception. Otherwise a new wrapper is built around it.
                if (IsGhostMode)
                {
                    return GetObject("Colors", true) as PropertyChartColorArray;
                }

				return new PropertyChartColorArray(this.GetObject("Colors", true));
			}
			internal set								{ this.ReplaceObject("Colors", value); }
		}

		public CollectionChartConditionalColors ConditionalColors
		{
			get										
			{
				if(this._conditionalColors == null)
				{
					_conditionalColors = new CollectionChartConditionalColors(this.GetObject("ConditionalColors", true));
					_conditionalColors.InitializeList();
				}
				return this._conditionalColors;
			}

		}

		public PropertyChartTitle Title
		{
			get										
			{
				// Only an unknown-property error maps to null; any other exception from GetObject
				// propagates.
				try
				{
					return new PropertyChartTitle(this.GetObject("Title", true));
				}
				catch (LL_UnknownProperty_Exception)
				{
					return null;
				}
			}

		}

		public CollectionManualLegend ManualLegend
		{
			get										
			{
				if(this._manualLegends == null)
				{
					_manualLegends = new CollectionManualLegend(this.GetObject("ManualLegend", true));
					_manualLegends.InitializeList();
				}
				return this._manualLegends;
			}

		}

	}

	

	/// <summary>
	/// DOM object that represents the generic chart engine.
	/// </summary>
	/// <remarks>
	/// <para>A chart definition (ListLabel.Definition) consists of all of the settings for a chart.</para>
	/// </remarks>
	public class PropertyChartEngineBase : DomItem
	{
		/// <exclude />
		internal PropertyChartEngineBase()
		{
		}

		/// <summary>
		/// Helper fills the settings that fit chartType. Each property is written only when its
		/// current value differs, which skips redundant SetProperty calls. SubTypeIndex is not
		/// touched here.
		/// </summary>
		internal PropertyChartEngineBase(LlChartType chartType)
		{
			var chartDefinition = new Helper.ChartDefinitions();
			Helper.AdjustChartDefinitionSettings(chartType, chartDefinition);
			if (ChartType != chartDefinition.ChartType)
				ChartType = chartDefinition.ChartType;
			if (DataMode != chartDefinition.DataMode)
				DataMode = chartDefinition.DataMode;
			if (Flat != chartDefinition.Flat)
				Flat = chartDefinition.Flat;
		}

        internal PropertyChartEngineBase(LlChartType chartType, DomItem item) : base(item)
		{
            var chartDefinition = new Helper.ChartDefinitions();
			Helper.AdjustChartDefinitionSettings(chartType,chartDefinition);
			if (ChartType != chartDefinition.ChartType)
				ChartType = chartDefinition.ChartType;
			if (DataMode != chartDefinition.DataMode)
				DataMode = chartDefinition.DataMode;
			if (Flat != chartDefinition.Flat)
				Flat = chartDefinition.Flat;
			// SubTypeIndex is applied only when Helper supplied one; a null leaves the stored
			// value unchanged.
			if (chartDefinition.SubTypeIndex != null && SubTypeIndex != chartDefinition.SubTypeIndex)
				SubTypeIndex = chartDefinition.SubTypeIndex;
		}

		internal PropertyChartEngineBase(DomItem item) : base(item)
		{
		}

		/// <summary>
		/// Reads as an empty string when the property is unknown. Writes that fail with any of the
		/// three caught exception types are silently dropped.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string SubTypeIndex				
		{
			get									
			{
				try
				{
					return GetProperty("SubTypeIndex", true);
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
					SetProperty("SubTypeIndex", value);
				}
				catch (LL_InvalidOperation_Exception)
				{
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
				catch (LL_Bad_Objecttype_Exception)
				{
				}
			}
		}


		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string ChartType					{ get	{ return GetProperty("ChartType",true)		 ; }		set { SetProperty("ChartType",value); } }
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string DataMode						{ get	{ return GetProperty("DataMode",true)		 ; }		set { SetProperty("DataMode",value); } }
		/// <summary>
		/// Stored as the text "True" or "False"; any other stored value reads as false.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public bool Flat							{ get	{ return GetProperty("Flat",true)=="True"	 ; }		set { SetProperty("Flat",value==true?"True":"False"); } }

		/// <summary>
		/// Reads as an empty string if the property is unsupported, and failed writes are ignored.
		/// </summary>
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string FrameColor
		{
			get									
			{
				try
				{
					return GetProperty("FrameColor", true);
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
					SetProperty("FrameColor", value);
				}
				catch (LL_InvalidOperation_Exception)
				{
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

		/// <summary>
		/// Follows the same pattern as FrameColor: an empty string on read failure, and ignored
		/// write failures.
		/// </summary>
		public string UseLightEffect
		{
			get									
			{
				try
				{
					return GetProperty("UseLightEffect", true);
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
					SetProperty("UseLightEffect", value);
				}
				catch (LL_InvalidOperation_Exception)
				{
				}
				catch (LL_UnknownProperty_Exception)
				{
				}
			}
		}

        /// <summary>
        /// The object name is taken from objectNames so that generated variables stay unique.
        /// </summary>
        internal override void GenerateCode(System.CodeDom.CodeMemberMethod method, string prefix, System.Collections.Hashtable objectNames)
        {
            string objectName = Designer.ListLabelCodeDomHelper.GetObjectName(GetType().ToString(), ref objectNames, true);
            System.CodeDom.CodeVariableDeclarationStatement decl;
            // The multi-row 3D bar engine is emitted as a constructor call on the chart's engine.
            // It targets objObjectChart if that name was already generated, otherwise
            // objSubItemChart. Every other engine type is emitted as a cast of the prefix
            // expression.
            if (this is PropertyChartEngineBar3DMultiRow)
            {
                System.CodeDom.CodeSnippetExpression engine;
                if (objectNames.ContainsKey("objObjectChart"))
                {
                    engine = new System.CodeDom.CodeSnippetExpression("objObjectChart.Definition.ChartEngine");
                }
                else
                {
                    engine = new System.CodeDom.CodeSnippetExpression("objSubItemChart.Definition.ChartEngine");
                }
                var initializer = new System.CodeDom.CodeObjectCreateExpression(typeof(PropertyChartEngineBar3DMultiRow), engine);
                decl = new System.CodeDom.CodeVariableDeclarationStatement(GetType(), objectName, initializer);
            }
            else
            {
                var initializer = new System.CodeDom.CodeCastExpression(GetType().ToString(), new System.CodeDom.CodeSnippetExpression(prefix));
                decl = new System.CodeDom.CodeVariableDeclarationStatement(GetType(), objectName, initializer);
            }
            method.Statements.Add(decl);

            try
            {
                // A secondary value axis is found by reflection, so any engine subclass that has
                // such a property gets code for it. Its path becomes, for example,
                // "<objectName>.SecondaryValueAxis". A ListLabelException raised while reading the
                // axis skips only this step.
                System.Reflection.PropertyInfo cAxis = GetType().GetProperty("SecondaryValueAxis");
                if (cAxis != null)
                {
                    DomItem cValueAxis = (DomItem)cAxis.GetValue(this, null);
                    if (cValueAxis != null)
                    {
                        cValueAxis.GenerateCode(method, objectName + "." + cAxis.Name, objectNames);
                    }
                }
            }
            catch (ListLabelException)
            {
            }

            base.GenerateCode(method, objectName, objectNames);
        }

        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
		{
			// For a source of a different engine type, the four identifying settings are written
			// first, and then the cast engine copies the rest. A source ChartType of "-1" throws
			// NotSupportedException only after those four values have already been written to this
			// engine.
			if (!Helper.ObjectsAreOfEqualType(source, this))
			{
				var chartEngineBase = source as PropertyChartEngineBase;
				ChartType = chartEngineBase.ChartType;
				DataMode = chartEngineBase.DataMode;
				Flat = chartEngineBase.Flat;
                SubTypeIndex = chartEngineBase.SubTypeIndex;
				if (chartEngineBase.ChartType == "-1")
				{
					throw new System.NotSupportedException();
				}
                Helper.SafeChartEngineCast(this).CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
			}
			else
				base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
		}
	}

	/// <summary>
	/// DOM object that represents the chart engine bar3d base.
	/// </summary>
	/// <remarks>
	/// <para>A chart definition (ListLabel.Definition) consists of all of the settings for a chart.</para>
	/// </remarks>
	public abstract class PropertyChartEngineBar3DExtendedBase : PropertyChartEngineBar3DBase
	{
		/// <exclude />
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		internal PropertyChartEngineBar3DExtendedBase(LlChartType chartType) : base(chartType) { }
		/// <exclude />
		protected PropertyChartEngineBar3DExtendedBase(LlChartType chartType, PropertyChartEngineBase item) : base(chartType, item) { }


		/// <summary>
		/// Same pattern as Colors: an "as" cast in ghost mode, otherwise a new wrapper each read.
		/// </summary>
		public PropertyCategoryAxisY YAxis
		{
			get										
			{
                if (IsGhostMode)
                {
                    return GetObject("YAxis", true) as PropertyCategoryAxisY;
                }

				return new PropertyCategoryAxisY(this.GetObject("YAxis", true));
			}
			internal set								{ this.ReplaceObject("YAxis", value); }
		}

		/// <summary>
		/// Same pattern as YAxis.
		/// </summary>
		public PropertyValueZAxisArray ZAxes
		{
			get										
			{
                if (IsGhostMode)
                {
                    return GetObject("ZAxes", true) as PropertyValueZAxisArray;
                }

				return new PropertyValueZAxisArray(this.GetObject("ZAxes", true));
			}
			internal set								{ this.ReplaceObject("ZAxes", value); }
		}


	}

	
}
