/*
 * Wraps a gauge definition of a DOM item as typed members. String settings go through GetProperty
 * and SetProperty, and nested parts are returned as new wrappers from GetObject. Several members
 * tolerate keys the underlying item may lack: StartValue, Pointer and the ScaleRangeRotationAngle
 * getter return null on failure, and the WidthHeightRelation and DesignScheme setters drop writes
 * that raise LL_UnknownProperty_Exception. CopyFrom is overridden so that Style is copied from the
 * source before the base copy runs.
 */
using System.ComponentModel;
using System.Reflection;
using evrilix.Reporting;
// Note that you should not create new DOM wrapper classes to directly derive from these base classes, since in general the parent
// determines whether a child-object is allowed to exist. Instead, extend the parent class.
namespace evrilix.Reporting.Dom
{
	public class PropertyGaugeDefinition: DomItem
	{
		internal PropertyGaugeDefinition(DomItem item): base(item){}
		internal PropertyGaugeDefinition() {}

        /// <summary>
        /// The attributes hide this method from designers and IntelliSense. The source must be a
        /// PropertyGaugeDefinition: for any other type the as-cast yields null, and reading Style
        /// then throws before the base copy starts.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        public override void CopyFrom(DomItem source, bool ignoreCollections, bool overwriteInternalId, bool forceSaveInvalidFormula = false)
        {
            Style = (source as PropertyGaugeDefinition).Style;

            base.CopyFrom(source, ignoreCollections, overwriteInternalId, forceSaveInvalidFormula);
        }

        /// <summary>
        /// Returns null instead of throwing when the item reports StartValue as unknown. Unlike
        /// Pointer, it does not catch TargetInvocationException.
        /// </summary>
        public PropertyStartValue StartValue 
        {
            get
            {
                try
                {
                    return new PropertyStartValue(GetObject("StartValue"));
                }
                catch (LL_UnknownProperty_Exception) { return null; }
            } 
        }
		public PropertyAlphaBlendableItem Frame{get{ return new PropertyAlphaBlendableItem(GetObject("Frame"));}}
		public PropertyAlphaBlendableItem Glass{get{ return new PropertyAlphaBlendableItem(GetObject("Glass"));}}
		public PropertyScaleLabels ScaleLabels{get{ return new PropertyScaleLabels(GetObject("ScaleLabels"));}}
        /// <summary>
        /// Returns null if fetching the Pointer child fails with either caught exception, so
        /// callers must check for null before using it.
        /// </summary>
        public PropertyPointer Pointer
        {
            get 
	        {
                try
                {
                    return new PropertyPointer(GetObject("Pointer"));
                }
                catch (TargetInvocationException) {return null;}
                catch (LL_UnknownProperty_Exception) {return null;}
            }
        }
		public PropertyTickmarksExt Tickmarks{get{ return new PropertyTickmarksExt(GetObject("Tickmarks"));}}
		public string WhiteSpaceBeforeScaleRange{get{ return GetProperty("WhiteSpaceBeforeScaleRange");} set{SetProperty("WhiteSpaceBeforeScaleRange", value);}}
		public string WhiteSpaceAfterScaleRange{get{ return GetProperty("WhiteSpaceAfterScaleRange");} set{SetProperty("WhiteSpaceAfterScaleRange", value);}}
		public PropertyScaleLimits MaximumValue{get{ return new PropertyScaleLimits(GetObject("MaximumValue"));}}
		public PropertyScaleLimits MinimumValue{get{ return new PropertyScaleLimits(GetObject("MinimumValue"));}}
        /// <summary>
        /// Only the getter is guarded, returning null on either exception. The setter has no catch,
        /// so failures propagate to the caller.
        /// </summary>
        public string ScaleRangeRotationAngle
        {
            get
            {
                try
                {
                    return GetProperty("ScaleRangeRotationAngle");
                }
                catch (TargetInvocationException) {return null;}
                catch (LL_UnknownProperty_Exception) {return null;}
            }
            set
            {
                SetProperty("ScaleRangeRotationAngle", value);
            }
        }
		/// <summary>
		/// SignalRanges is fixed to the SignalItem type argument.
		/// </summary>
		public PropertySignalRanges<SignalItem> SignalRanges { get { return new PropertySignalRanges<SignalItem>(GetObject("SignalRanges")); } }
        public PropertyLabels Labels { get { return new PropertyLabels(GetObject("Labels"));}}
		public string Value{get{ return GetProperty("Value");} set{SetProperty("Value", value);}}
		public string Style{get{ return GetProperty("Style");} set{SetProperty("Style", value);}}
		/// <summary>
		/// The getter passes false as the second argument to GetProperty. The setter swallows
		/// LL_UnknownProperty_Exception, so a write to an unsupported key has no effect and raises
		/// no error.
		/// </summary>
		public string WidthHeightRelation
		{
			get
			{
				return GetProperty("WidthHeightRelation", false);
			}
			set
			{
				try {
					SetProperty("WidthHeightRelation", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
		/// <summary>
		/// Follows the same pattern as WidthHeightRelation: the getter passes false, and the setter
		/// discards writes that raise LL_UnknownProperty_Exception.
		/// </summary>
		public string DesignScheme
		{
			get
			{
				return GetProperty("DesignScheme", false);
			}
			set
			{
				try {
					SetProperty("DesignScheme", value);
				}
				catch(LL_UnknownProperty_Exception) {}
			}
		}
	}
}
