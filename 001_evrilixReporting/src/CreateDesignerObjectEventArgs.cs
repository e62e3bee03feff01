/*
 * Event data raised when a designer object is first placed. It carries the parent window handle,
 * exposes it on demand as an IWin32Window, and lets handlers refuse the creation through Created.
 */
namespace evrilix.Reporting
{
    using System;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Windows.Forms;

    public class CreateDesignerObjectEventArgs : EventArgs, IDisposable
    {
        private IntPtr _hWnd;
        private DesignerWindow _designerWindow;
        private bool disposed;

        public CreateDesignerObjectEventArgs(IntPtr hWnd)
        {
            _hWnd = hWnd;

            // Created starts as true, so DesignerObject.FirstCreation succeeds unless a handler
            // sets it to false.
            this.Created = true;
        }

        /// <summary>
        /// Gets the main window of the List &amp; Label Designer
        /// </summary>
        public IWin32Window DesignerWindow
        {
            get
            {
                // The wrapper is built on first access and reused afterwards.
                if (_designerWindow == null)
                {
                    _designerWindow = new DesignerWindow(this._hWnd);
                }
                return _designerWindow;
            }
        }

        public bool Created { get; set; }

        #region IDisposable member

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~CreateDesignerObjectEventArgs()
        {
            Dispose(false);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                // The wrapper is released only on the Dispose path and only if DesignerWindow was
                // ever read; the finalizer path just sets the flag.
                if (disposing)
                {
                    if (_designerWindow != null)
                    {
                        _designerWindow.Dispose();
                    }
                }
                disposed = true;
            }
        }

        #endregion
    }
}
