using System;

namespace evrilix.Reporting
{
    /// <summary>
    /// Class for the EventArgs of the SetOptionString event of the designer control
    /// </summary>
    public class SetOptionStringEventArgs : System.EventArgs
    {
        /// <summary>
        /// Value of the option to set via SetOptionString
        /// </summary>
        public string Option { get; set; }

        /// <summary>
        /// Value of the text to give as a parameter for the SetOptionString call
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Constructor of the EventArgs
        /// </summary>
        /// <param name="option">The option to carry in the EventArgs</param>
        /// <param name="text">The text paramter to carry in the EventArgs</param>
        public SetOptionStringEventArgs(string option, string text)
        {
            this.Option = option;
            this.Text = text;
        }
    }
}
