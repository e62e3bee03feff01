/*
 * Carries the finished copy from IDesignerObject.Clone to PostCloneDesignerObject handlers, which
 * are raised on the original.
 */
namespace evrilix.Reporting
{
    using System;

    public class PostCloneDesignerObjectEventArgs : System.EventArgs
    {
        DesignerObject _clone;

        public PostCloneDesignerObjectEventArgs(DesignerObject clone)
        {
            _clone = clone;
        }

        public DesignerObject Clone
        {
            get
            {
                return _clone;
            }
        }
    }
}
