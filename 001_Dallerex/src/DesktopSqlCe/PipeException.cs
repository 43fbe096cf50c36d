namespace Dallerex.DesktopSqlCe
{
    using System;

    /// <summary>
    /// An exception that represents a device pipe error response.
    /// </summary>
    public class PipeException : ApplicationException
    {
        /// <see cref="System.ApplicationException" />
        public PipeException( string strMessage ) : base( strMessage )
        {
            // Marks the exception as coming from the device pipe.
            Source = "Pipe";
        }
    }
}
