/*
 * Codes 0 to 3 naming where an exception is reported: the event log, email, a text file or an XML
 * file.
 */
using System;

namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the Exception Constants used.
	/// </summary>
	public class ExceptionConstants
	{
        public const int EXCEPTION_EVENTLOG = 0;
        public const int EXCEPTION_EMAIL    = 1;
        public const int EXCEPTION_TXTFILE  = 2;
        public const int EXCEPTION_XMLFILE  = 3;

		public ExceptionConstants()
		{
		}
	}
}
