using System;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Defines how an object is respositioned on the vertical axis if the outer bounds of its
    /// parent object are changes
    /// </summary>
    [Flags()]
    public enum LlDomVerticalLinkType
    {
        /// <summary>
        /// Do not relink the object at all
        /// </summary>
        None = 0x0000,

        /// <summary>
        /// Keep the object at its current vertical distance from the start of its 
        /// parent object. This is the most common setting, which is used by default
        /// </summary>
        RelativeToStart = 0x0010,
        /// <summary>
        /// Keep the object at its current vertical distance from the end of its
        /// parent object
        /// </summary>
        RelativeToEnd = 0x0020,

        /// <summary>
        /// Keep the object at its current vertical distance to both the start and end of its 
        /// parent object. The size of the object is automatically adapted to changes in size
        /// of its parent window. 
        /// </summary>
        AtEnd = 0x0030,

        /// <summary>
        /// Keep the object at its current vertical distance to both the start and end of its 
        /// parent object. The object keeps its size when its parent is resized.
        /// </summary>
        AtEndKeepSize = 0x4000
    }
}
