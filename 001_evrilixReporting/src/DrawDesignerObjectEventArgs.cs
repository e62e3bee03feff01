namespace evrilix.Reporting
{
  using System;
  using System.Drawing;

  /// <summary>
  /// Event Arguments for DrawDesignerObject-Event
  /// </summary>
  public class DrawDesignerObjectEventArgs : EventArgs, IDisposable
  {
    #region Fields

    private Graphics _Graphics;
    private Rectangle _ClipRectangle;
    private bool _printFinished;
    private bool _isDesignMode;
    private bool disposed;

    #endregion

    #region Constructor

    /// <summary>
    /// .ctor
    /// </summary>
    public DrawDesignerObjectEventArgs(IntPtr hDC, IntPtr refhDC, Rectangle clipRectangle, bool printFinished, bool isDesignMode, bool scale)
    {
      _ClipRectangle = clipRectangle;

      _Graphics = GDIPlusHelper.GetGraphicsFromhDC(hDC, refhDC, clipRectangle, scale);
      _printFinished = printFinished;
      _isDesignMode = isDesignMode;
    }

    #endregion

    #region Dispose

    public void Dispose()
    {
        this.Dispose(true);
        GC.SuppressFinalize(this);
    }

    ~DrawDesignerObjectEventArgs()
    {
        Dispose(false);
    }

    protected virtual void Dispose(bool disposing)
    {
        if (disposing && !disposed)
        {
            _Graphics.Dispose();
            disposed = true;
        }
    }
    #endregion

    #region Properties

    /// <summary>
    /// Gets the Graphics-Object, wrapped in .NET to draw the preview within a event handler
    /// </summary>
    public Graphics Graphics
    {
      get
      {
        return _Graphics;
      }
    }

    /// <summary>
    /// Gets or sets the ClipRectangle (device unit)
    /// </summary>
    public Rectangle ClipRectangle
    {
        get
        {
            return _ClipRectangle;
        }
        set
        {
            _ClipRectangle = value;
        }
    }

    /// <summary>
    /// Gets or sets a value that indicates whether the designer object wants to force to stop the print.
    /// </summary>
    public bool PrintFinished
    {
        get
        {
            return this._printFinished;
        }
        set
        {
            this._printFinished = value;
        }
    }

    public bool IsDesignMode
    {
        get
        {
            return _isDesignMode;
        }
    }

    #endregion
  }
}
