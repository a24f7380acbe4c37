/*
 * Holds the carriage-return plus line-feed pair used to separate lines in error-log messages.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the text values.
	/// </summary>
	public class TextConstants
	{
        // text constants
        public static readonly string CRLF  = "\r\n";

		public TextConstants()
		{
		}
	}
}
