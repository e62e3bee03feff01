/*
 * Delegate types for events; each takes a sender and an event-argument object.
 */
using System;

namespace evrilix.Reporting
{
    /// <summary>
    /// Plain EventArgs carries no data, so handlers of this delegate receive only the notification.
    /// </summary>
    public delegate void ResetPrintStateDesignerObjectHandler(object sender, EventArgs e);

    public delegate void SaveFilenameHandler(object sender, SaveFilenameEventArgs e);

    public delegate void SelectMenuHandler(object sender, SelectMenuEventArgs e);

    public delegate void SetOptionStringHandler(object sender, SetOptionStringEventArgs e);

    public delegate void ShowHelpHandler(object sender, ShowHelpEventArgs e);

    public delegate void VariableHelpTextHandler(object sender, VariableHelpTextEventArgs e);

    public delegate void ViewerButtonClickedHandler(object sender, ViewerButtonClickedEventArgs e);

    public delegate void ViewerButtonStateHandler(object sender, ViewerButtonStateEventArgs e);
}
