using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines how an object is respositioned on the horizontal axis if the outer bounds of its
    /// parent object are changes
    /// </summary>
    [Flags()]
    public enum LlDomHorizontalLinkType
    {
        /// <summary>
        /// Do not relink the object at all
        /// </summary>
        None = 0x0000,

        /// <summary>
        /// Keep the object at its current horizontal distance from the start of its 
        /// parent object. This is the most common setting, which is used by default
        /// </summary>
        RelativeToStart = 0x0001,

        /// <summary>
        /// Keep the object at its current horizontal distance from the end of its
        /// parent object
        /// </summary>
        RelativeToEnd = 0x0002,

        /// <summary>
        /// Keep the object at its current horizontal distance to both the start and end of its 
        /// parent object. The size of the object is automatically adapted to changes in size
        /// of its parent window. 
        /// </summary>
        AtEnd = 0x0003,

        /// <summary>
        /// Keep the object at its current horizontal distance to both the start and end of its 
        /// parent object. The object keeps its size then its parent is resized. If only one
        /// point is given, the object is just moved but not resized.
        /// </summary>
        AtEndKeepSize = 0x4000
    }
}
