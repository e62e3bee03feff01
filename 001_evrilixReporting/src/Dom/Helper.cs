/*
 * Converts between generic property wrappers and their specific subclasses, and between chart and
 * gauge type enums and the string codes stored in the project. The Safe*Cast methods read one
 * discriminator (barcode type, formatter name, axis property, chart codes or action type) and
 * build the matching subclass around the same underlying object. When nothing matches, they either
 * hand back the input or build a base wrapper. For charts, SafeChartTypeCast and
 * SafeChartEngineCast read the ChartType, DataMode, SubTypeIndex and Flat codes, and
 * AdjustChartDefinitionSettings writes them back. Gauges have the same pair through the Style
 * code.
 */
using System;
using System.Reflection;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Holds no fields, so each method's result depends only on its arguments and the properties it
    /// reads from them.
    /// </summary>
    internal static class Helper
    {

        /// <summary>
        /// Picks a subclass from BarcodeType for the ten listed types. Any other type returns the
        /// very same input instance, so callers cannot assume they received a new object. A null
        /// input throws NullReferenceException when BarcodeType is read.
        /// </summary>
        public static PropertyBarcodeSource SafeBarcodeSourceCast(PropertyBarcodeSource input)
        {
            switch (input.BarcodeType)
            {
               case LlBarcodeType.PDF417: return new PropertyPDF417BarcodeSource(input);
               case LlBarcodeType.Maxicode: return new PropertyMaxicodeBarcodeSource(input);
               case LlBarcodeType.Maxicode_UPS: return new PropertyMaxicodeUPSBarcodeSource(input);
               case LlBarcodeType.Datamatrix: return new PropertyDatamatrixBarcodeSource(input);
               case LlBarcodeType.Aztec: return new PropertyAztecBarcodeSource(input);
               case LlBarcodeType.QRCode: return new PropertyQRBarcodeSource(input);
               case LlBarcodeType.MicroPDF417: return new PropertyMicroPDF417BarcodeSource(input);
               case LlBarcodeType.PremiumAddress: return new PropertyPremiumAddressBarcodeSource(input);
               case LlBarcodeType.CodablockF: return new PropertyCodablockFBarcodeSource(input);
               case LlBarcodeType.EPC: return new PropertyEPCBarcodeSource(input);
               default: return input;
            }
        }

        /// <summary>
        /// The type is read from input, but the wrapper is built from source, so both must describe
        /// the same barcode. Unlike SafeBarcodeSourceCast, the default case also constructs a new
        /// base wrapper instead of returning source.
        /// </summary>
        public static PropertyTableFieldBarCodeSource SafeTableFieldBarcodeSourceCast(PropertyTableFieldBarCodeSource source, TableFieldBarcode input)
        {
			switch (input.BarcodeType)
			{
				case LlBarcodeType.PDF417: return new PropertyTableFieldPDF417BarcodeSource(source);
				case LlBarcodeType.Maxicode: return new PropertyTableFieldMaxicodeBarcodeSource(source);
				case LlBarcodeType.Maxicode_UPS: return new PropertyTableFieldMaxicodeUPSBarcodeSource(source);
				case LlBarcodeType.Datamatrix: return new PropertyTableFieldDatamatrixBarcodeSource(source);
				case LlBarcodeType.Aztec: return new PropertyTableFieldAztecBarcodeSource(source);
				case LlBarcodeType.QRCode: return new PropertyTableFieldQRBarcodeSource(source);
				case LlBarcodeType.MicroPDF417: return new PropertyTableFieldMicroPDF417BarcodeSource(source);
				case LlBarcodeType.PremiumAddress: return new PropertyTableFieldPremiumAddressBarcodeSource(source);
				case LlBarcodeType.CodablockF: return new PropertyTableFieldCodablockFBarcodeSource(source);
				case LlBarcodeType.EPC: return new PropertyTableFieldEPCBarcodeSource(source);
				default: return new PropertyTableFieldBarCodeSource(source);
			}
		}

        /// <summary>
        /// FormatterType is matched exactly and case-sensitively. "DOUBLE" yields the double
        /// formatter and "" yields a fresh base wrapper. A null or unrecognised name matches no
        /// label and returns the input itself.
        /// </summary>
        public static PropertyOutputFormatterBase SafeFormatterCast(PropertyOutputFormatterBase input)
        {
            switch (input.FormatterType)
            {
               case "DOUBLE": return new PropertyOutputFormatterDouble(input);
               case "CURRENCY": return new PropertyOutputFormatterCurrency(input);
               case "DATE": return new PropertyOutputFormatterDate(input);
               case "TIME": return new PropertyOutputFormatterTime(input);
               case "DATETIME": return new PropertyOutputFormatterDateTime(input);
               case "PERCENTAGE": return new PropertyOutputFormatterPercentage(input);
               case "DEGREE": return new PropertyOutputFormatterDegree(input);
               case "DATEDIFF": return new PropertyOutputFormatterDateTimeDiff(input);
               case "": return new PropertyOutputFormatterBase(input);
               default: return input;
            }
        }

        /// <summary>
        /// BubbleChartMode is checked before AxisScale, so it wins when both exist. For example, an
        /// axis with BubbleChartMode "2" and an AxisScale property returns the input unchanged
        /// rather than a PropertyValueAxis.
        /// </summary>
        public static PropertyValueAxisBase SafeValueAxisCast(PropertyValueAxisBase input)
        {
            if (input.PropertyExists("BubbleChartMode"))
            {
                switch (input.GetProperty("BubbleChartMode"))
                {
                   case "0": return new PropertyValueAxisBubbleChartScattered(input);
                   case "1": return new PropertyValueAxisBubbleChartSorted(input);
                   default: return input;
                }
            }
            else if (input.PropertyExists("AxisScale"))
            {
                return new PropertyValueAxis(input);
            }
            else
            {
                return input;
            }
        }

		/// <summary>
		/// Reads the stored codes as a decision tree: ChartType picks the family, SubTypeIndex
		/// decides pie versus donut and the funnel orientation, DataMode picks the variant, and
		/// Flat picks 2D versus 3D. For example, ChartType "1", DataMode "2" and Flat true give
		/// Bar2DClustered. Any combination that no case returns from ends in
		/// NotImplementedException.
		/// </summary>
		public static LlChartType SafeChartTypeCast(PropertyChartEngineBase input)
		{
			switch (input.ChartType)
			{
				case "0":
					switch (input.SubTypeIndex)
					{
						case "0":
							// Pie codes "0"/"0" with Flat true give Pie2D; any other Flat value
							// gives Pie3D.
							if (input.Flat == true) return LlChartType.Pie2D;
							else return LlChartType.Pie3D;
						case "1":
							if (input.Flat == true) return LlChartType.Donut2D;
							else return LlChartType.Donut3D;
						default:
							throw new NotImplementedException();
					}
				case "1":
					switch (input.DataMode)
					{
						case "0":
							if (input.Flat == true) return LlChartType.Bar2D;
							else return LlChartType.Bar3D;
						case "1":
							// This is the only bar variant that returns the same value whatever
							// Flat holds.
							return LlChartType.Bar3DMultiRow;
						case "2":
							if (input.Flat == true) return LlChartType.Bar2DClustered;
							else return LlChartType.Bar3DClustered;
						case "3":
							if (input.Flat == true) return LlChartType.Bar2DStacked;
							else return LlChartType.Bar3DStacked;
						case "4":
							if (input.Flat == true) return LlChartType.Bar2DStackedRelative;
							else return LlChartType.Bar3DStackedRelative;
						default:
							throw new NotImplementedException();
					}
				case "2":
					switch (input.DataMode)
					{
						case "0":
							// Line charts resolve only when Flat is true. A false Flat, or a
							// DataMode such as "2", breaks out here and reaches the throw at the
							// end of the method.
							if (input.Flat == true) return LlChartType.LineSimple;
							break;
						case "1":
							if (input.Flat == true) return LlChartType.LineMultiRow;
							break;
						case "3":
							if (input.Flat == true) return LlChartType.LineStacked;
							break;
						case "4":
							if (input.Flat == true) return LlChartType.LineStackedRelative;
							break;
					}
					break;
				case "3":
					switch (input.DataMode)
					{
						case "0":
							// Area charts follow the same rule as lines, and DataMode "1" has no
							// area mapping.
							if (input.Flat == true) return LlChartType.AreaSimple;
							break;
						case "3":
							if (input.Flat == true) return LlChartType.AreaStacked;
							break;
						case "4":
							if (input.Flat == true) return LlChartType.AreaStackedRelative;
							break;
					}
					break;
				case "4":
					switch (input.DataMode)
					{
						case "1":
							// Bubble charts use DataMode "1" for sorted and "5" for scattered, and
							// both need Flat true.
							if (input.Flat == true) return LlChartType.BubbleSorted;
							break;
						case "5":
							if (input.Flat == true) return LlChartType.BubbleScattered;
							break;
					}
					break;

				case "5":
					switch (input.SubTypeIndex)
					{
						// Funnels are chosen by SubTypeIndex alone; DataMode and Flat are ignored.
						case "0": return LlChartType.FunnelVertical;
						case "1": return LlChartType.FunnelHorizontal;
					}
					break;

				case "6":
					// Shape file charts ignore every other code.
					return LlChartType.ShapeFile;

				case "7":
					switch (input.DataMode)
					{
						// Radar charts ignore Flat, and DataMode "2" is not mapped, so it throws.
						case "0":
							return LlChartType.RadarSimple;
						case "1":
							return LlChartType.RadarClustered;
						case "3":
							return LlChartType.RadarStacked;
						case "4":
							return LlChartType.RadarStackedRelative;
					}
					break;
				case "8":
					switch (input.DataMode)
					{
						// Tree maps map only DataMode "0" and "1".
						case "0":
							return LlChartType.TreeMapSimple;
						case "1":
							return LlChartType.TreeMapClustered;
					}
					break;
				case "9":
					return LlChartType.Rscript;
			}

			// Also reached by any ChartType without a case, including "-1", which
			// AdjustChartDefinitionSettings writes for LlChartType.Unknown.
			throw new NotImplementedException();
		}


		/// <summary>
		/// Follows the same tree as SafeChartTypeCast but returns a wrapper subclass. It differs
		/// where codes are unmapped: non-flat line and area charts come back unchanged, and an
		/// unknown ChartType is returned as-is in ghost mode.
		/// </summary>
		public static PropertyChartEngineBase SafeChartEngineCast(PropertyChartEngineBase input)
        {
            switch (input.ChartType)
            {
               case "0":
                  switch (input.SubTypeIndex)
                  {
                     case "0":
                     // Each branch passes the same input to the subclass constructor, so the
                     // result wraps the same stored chart engine.
                     if (input.Flat == true) return new PropertyChartEnginePie2D(input);
                     else return new PropertyChartEnginePie3D(input);

                     case "1":
					 if (input.Flat == true) return new PropertyChartEngineDonut2D(input);
					 else return new PropertyChartEngineDonut3D(input);

                     default: throw new NotImplementedException();
                  }

               case "1":
                  switch (input.DataMode)
                  {
                     case "0":
                     if (input.Flat == true) return new PropertyChartEngineBar2D(input);
                     else return new PropertyChartEngineBar3D(input);

                     // As in SafeChartTypeCast, Flat is not consulted for DataMode "1" bars.
                     case "1": return new PropertyChartEngineBar3DMultiRow(input);

                     case "2":
					 if (input.Flat == true) return new PropertyChartEngineBar2DClustered(input);
					 else return new PropertyChartEngineBar3DClustered(input);

                     case "3":
					 if (input.Flat == true) return new PropertyChartEngineBar2DStacked(input);
					 else return new PropertyChartEngineBar3DStacked(input);

                     case "4":
					 if (input.Flat == true) return new PropertyChartEngineBar2DStackedRelative(input);
					 else return new PropertyChartEngineBar3DStackedRelative(input);

                     default: throw new NotImplementedException();
                  };

               case "2":
                  // A non-flat line engine is returned as the base input before DataMode is
                  // examined. SafeChartTypeCast throws for the same codes.
                  if (input.Flat == false) return input;
                  switch (input.DataMode)
                  {
                     case "0": return new PropertyChartEngineLineSimple(input);
                     case "1": return new PropertyChartEngineLineMultiRow(input);
                     case "3": return new PropertyChartEngineLineStacked(input);
                     case "4": return new PropertyChartEngineLineStackedRelative(input);
                     default: throw new NotImplementedException();
                  }
               case "3":
                  // Non-flat area engines are likewise returned unchanged. Flat area engines with
                  // DataMode "1" or "2" throw.
                  if (input.Flat == false) return input;
                  switch (input.DataMode)
                  {
                     case "0": return new PropertyChartEngineAreaSimple(input);
                     case "3": return new PropertyChartEngineAreaStacked(input);
                     case "4": return new PropertyChartEngineAreaStackedRelative(input);
                     default: throw new NotImplementedException();
                  }

               case "4":
                  switch (input.DataMode)
                  {
                     // With Flat false, DataMode "1" or "5" breaks out of the inner switch and
                     // hits the throw right after it. Any other DataMode throws at once.
                     case "1": if (input.Flat == true) return new PropertyChartEngineBubbleSorted(input);
                     break;
                     case "5": if (input.Flat == true) return new PropertyChartEngineBubbleScattered(input);
                     break;
                     default: throw new NotImplementedException();
				 }
				 throw new NotImplementedException();
			   case "5":
			      switch (input.SubTypeIndex)
			      {
			         case "0": return new PropertyChartEngineFunnelVertical(input);
			         case "1": return new PropertyChartEngineFunnelHorizontal(input);
			         default: throw new NotImplementedException();
			      };
			   case "6":
			      return new PropertyChartEngineShapeFile(input);
			   case "7":
			      switch (input.DataMode)
			      {
			         case "0": return new PropertyChartEngineRadarSimple(input);
			         case "1": return new PropertyChartEngineRadarClustered(input);
			         case "3": return new PropertyChartEngineRadarStacked(input);
			         case "4": return new PropertyChartEngineRadarStackedRelative(input);
			         default: throw new NotImplementedException();
			      }
			   case "8":
			      switch (input.DataMode)
			      {
			         // The tree map cases cover DataMode "0" and "1", the same codes that
			         // SafeChartTypeCast maps to its two tree map types.
			         case "0": return new PropertyChartEngineTreeMapSingle(input);
			         case "1": return new PropertyChartEngineTreeMapClustered(input);
			         default: throw new NotImplementedException();
			      };
			   case "9":
			      return new PropertyChartEngineRscript(input);
			   default:
			      // Without ghost mode, an unknown ChartType such as "-1" throws here instead of
			      // yielding a wrapper.
			      if (input.IsGhostMode) return input; 
			      else throw new NotImplementedException();
            }
        }

        /// <summary>
        /// ActionType "0" to "4" select the five action subclasses. Any other value, including
        /// null, returns the input itself.
        /// </summary>
        public static PropertyInputButtonActionBase SafeButtonActionCast(PropertyInputButtonActionBase input)
        {
            switch (input.ActionType)
            {
               case "0": return new PropertyInputButtonActionSendTo(input);
               case "1": return new PropertyInputButtonActionSaveAs(input);
               case "2": return new PropertyInputButtonActionHttpPost(input);
               case "3": return new PropertyInputButtonActionLink(input);
               case "4": return new PropertyInputButtonActionPdfSig(input);
               default: return input;
            }
        }

        
		/// <summary>
		/// Compares two objects and determines whether they are of identical type
		/// (so that a cast is safe to use).
		/// </summary>
		/// <param name="object1">The first object.</param>
		/// <param name="object2">The second object.</param>
		public static bool ObjectsAreOfEqualType(object object1, object object2)
		{
			// Compares exact runtime types, so a derived wrapper and its base type compare as
			// unequal even though the derived object can be cast to the base. A null argument
			// throws NullReferenceException.
			return object1.GetType() == object2.GetType();
		}


		/// <summary>
		/// Writes the Style code that SafeDomGaugeTypeCast reads back, using "0" for Round, "1" for
		/// LinearVertical and "2" for LinearHorizontal. A gauge type without a case leaves Style as
		/// it was.
		/// </summary>
		public static void AdjustGaugeDefinitionSettings(LlDomGaugeType gaugeType, PropertyGaugeDefinition definition)
		{
			switch (gaugeType)
			{
				case LlDomGaugeType.Round:
					definition.SetProperty("Style", "0");
					break;
				case LlDomGaugeType.LinearVertical:
					definition.SetProperty("Style", "1");
					break;
				case LlDomGaugeType.LinearHorizontal:
					definition.SetProperty("Style", "2");
					break;
			}
		}
		/// <summary>
		/// Any Style other than "0", "1" or "2", null included, falls back to Round, so this method
		/// never throws on unexpected codes.
		/// </summary>
		public static LlDomGaugeType SafeDomGaugeTypeCast(PropertyGaugeDefinition input)
		{
			switch (input.Style)
			{
				case "0": return LlDomGaugeType.Round;
				case "1": return LlDomGaugeType.LinearVertical;
				case "2": return LlDomGaugeType.LinearHorizontal;
				default: return LlDomGaugeType.Round;
			}
		}
		/// <summary>
		/// A plain holder for the four chart codes, filled by the first
		/// AdjustChartDefinitionSettings overload and copied by the second. SubTypeIndex stays null
		/// unless the chart type sets it.
		/// </summary>
		public class ChartDefinitions
		{
			public string ChartType { get; set; }
			public string DataMode { get; set; }
			public bool Flat { get; set; }
			public string SubTypeIndex { get; set; }
		}


		/// <summary>
		/// Inverse of SafeChartTypeCast: it writes the codes that the reader maps back to the same
		/// enum. For example, Donut3D writes "0", "0", SubTypeIndex "1" and Flat false, which
		/// SafeChartTypeCast turns back into Donut3D. Only pie, donut and funnel set SubTypeIndex.
		/// An enum value without a case leaves the holder untouched.
		/// </summary>
		static public void AdjustChartDefinitionSettings(LlChartType chartType, ChartDefinitions definition)
		{
			switch (chartType)
			{
				case LlChartType.Bar2D:
					definition.ChartType = "1";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.Bar2DClustered:
					definition.ChartType = "1";
					definition.DataMode = "2";
					definition.Flat = true;
					break;
				case LlChartType.Bar2DStacked:
					definition.ChartType = "1";
					definition.DataMode = "3";
					definition.Flat = true;
					break;
				case LlChartType.Bar2DStackedRelative:
					definition.ChartType = "1";
					definition.DataMode = "4";
					definition.Flat = true;
					break;
				case LlChartType.Bar3D:
					definition.ChartType = "1";
					definition.DataMode = "0";
					definition.Flat = false;
					break;
				case LlChartType.Bar3DClustered:
					definition.ChartType = "1";
					definition.DataMode = "2";
					definition.Flat = false;
					break;
				// Flat is written as false here, though the reader returns Bar3DMultiRow whatever
				// Flat holds.
				case LlChartType.Bar3DMultiRow:
					definition.ChartType = "1";
					definition.DataMode = "1";
					definition.Flat = false;
					break;
				case LlChartType.Bar3DStacked:
					definition.ChartType = "1";
					definition.DataMode = "3";
					definition.Flat = false;
					break;
				case LlChartType.Bar3DStackedRelative:
					definition.ChartType = "1";
					definition.DataMode = "4";
					definition.Flat = false;
					break;
				case LlChartType.LineStacked:
					definition.ChartType = "2";
					definition.DataMode = "3";
					definition.Flat = true;
					break;
				case LlChartType.LineStackedRelative:
					definition.ChartType = "2";
					definition.DataMode = "4";
					definition.Flat = true;
					break;
				case LlChartType.LineMultiRow:
					definition.ChartType = "2";
					definition.DataMode = "1";
					definition.Flat = true;
					break;
				case LlChartType.LineSimple:
					definition.ChartType = "2";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.Pie2D:
					definition.ChartType = "0";
					definition.DataMode = "0";
					definition.SubTypeIndex = "0";
					definition.Flat = true;
					break;
				case LlChartType.Pie3D:
					definition.ChartType = "0";
					definition.DataMode = "0";
					definition.SubTypeIndex = "0";
					definition.Flat = false;
					break;
				case LlChartType.AreaSimple:
					definition.ChartType = "3";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.AreaStacked:
					definition.ChartType = "3";
					definition.DataMode = "3";
					definition.Flat = true;
					break;
				case LlChartType.AreaStackedRelative:
					definition.ChartType = "3";
					definition.DataMode = "4";
					definition.Flat = true;
					break;
				case LlChartType.BubbleSorted:
					definition.ChartType = "4";
					definition.DataMode = "1";
					definition.Flat = true;
					break;
				case LlChartType.BubbleScattered:
					definition.ChartType = "4";
					definition.DataMode = "5";
					definition.Flat = true;
					break;
				// Funnels need SubTypeIndex, since both readers choose the orientation from it
				// rather than from DataMode.
				case LlChartType.FunnelHorizontal:
					definition.ChartType = "5";
					definition.DataMode = "0";
					definition.Flat = true;
					definition.SubTypeIndex = "1";
					break;
				case LlChartType.FunnelVertical:
					definition.ChartType = "5";
					definition.DataMode = "0";
					definition.Flat = true;
					definition.SubTypeIndex = "0";
					break;
				case LlChartType.Donut2D:
					definition.ChartType = "0";
					definition.DataMode = "0";
					definition.SubTypeIndex = "1";
					definition.Flat = true;
					break;
				case LlChartType.Donut3D:
					definition.ChartType = "0";
					definition.DataMode = "0";
					definition.SubTypeIndex = "1";
					definition.Flat = false;
					break;
				case LlChartType.ShapeFile:
					definition.ChartType = "6";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.RadarSimple:
					definition.ChartType = "7";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.RadarClustered:
					definition.ChartType = "7";
					definition.DataMode = "1";
					definition.Flat = true;
					break;
				case LlChartType.RadarStacked:
					definition.ChartType = "7";
					definition.DataMode = "3";
					definition.Flat = true;
					break;
				case LlChartType.RadarStackedRelative:
					definition.ChartType = "7";
					definition.DataMode = "4";
					definition.Flat = true;
					break;
				case LlChartType.TreeMapSimple:
					definition.ChartType = "8";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.TreeMapClustered:
					definition.ChartType = "8";
					definition.DataMode = "1";
					definition.Flat = true;
					break;
				// ChartType "-1" has no case in either reader. SafeChartTypeCast throws on it, and
				// SafeChartEngineCast returns the input only in ghost mode.
				case LlChartType.Unknown:
					definition.ChartType = "-1";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
				case LlChartType.Rscript:
					definition.ChartType = "9";
					definition.DataMode = "0";
					definition.Flat = true;
					break;
			}
		}

		/// <summary>
		/// Fills a fresh holder and then copies its codes into the definition's chart engine. For
		/// an enum value with no case, the holder keeps its defaults (null strings and false), and
		/// those defaults are what get written.
		/// </summary>
		static public void AdjustChartDefinitionSettings(LlChartType chartType, PropertyChartDefinition definition)
        {
            ChartDefinitions helperStruct = new ChartDefinitions();
            AdjustChartDefinitionSettings(chartType, helperStruct);
			// ChartType is set through the raw ChartEngine object property, while DataMode and
			// Flat use the typed ChartEngine properties.
			definition.GetObject("ChartEngine").SetProperty("ChartType", helperStruct.ChartType);
			definition.ChartEngine.DataMode = helperStruct.DataMode;
			definition.ChartEngine.Flat = helperStruct.Flat;

			// SubTypeIndex is null for chart types other than pie, donut and funnel. Skipping the
			// write keeps whatever SubTypeIndex the engine already holds.
			if (helperStruct.SubTypeIndex != null)
			{
				definition.ChartEngine.SubTypeIndex = helperStruct.SubTypeIndex;
			}

		}

	}
}
