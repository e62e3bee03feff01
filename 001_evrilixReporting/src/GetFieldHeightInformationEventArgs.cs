namespace evrilix.Reporting
{
    using System;
    using System.Drawing;

    public class GetFieldHeightInformationEventArgs : EventArgs, IDisposable
    {

        private Rectangle _rectangle;
        private Graphics _graphics;
        private bool disposed;

        public GetFieldHeightInformationEventArgs(IntPtr hDC, Rectangle rectangle, int pnMinHeight, int pnIdealHeight, bool scale)
        {
            _rectangle = rectangle;

            _graphics = GDIPlusHelper.GetGraphicsFromhDC(hDC, hDC, rectangle, scale);

            this.MinimalHeight = pnMinHeight;
            this.IdealHeight = pnIdealHeight;
        }

        /// <summary>
        /// Gets or sets the minimal height of the object in device units
        /// </summary>
        public int MinimalHeight { get; set; }

        /// <summary>
        /// Gets or sets the ideal height in device units
        /// </summary>
        public int IdealHeight { get; set; }

        /// <summary>
        /// Gets the available space for the draw
        /// </summary>
        public Rectangle AvailableSpace
        {
            get
            {
                return _rectangle;
            }
        }

        /// <summary>
        /// Gets the initialized GDI+ graphics for the available space
        /// </summary>
        public Graphics Graphics
        {
            get
            {
                return _graphics;
            }
        }

        #region IDisposable Member

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~GetFieldHeightInformationEventArgs()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing && !disposed)
            {
                _graphics.Dispose();
                disposed = true;
            }
        }

        #endregion
    }
}
