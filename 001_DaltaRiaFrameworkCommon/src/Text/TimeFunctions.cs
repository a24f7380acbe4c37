/*
 * Turns a DateTime into one string of digits by padding each date and time part with leading zeros
 * and joining them from year down to millisecond. Each part is padded to its own fixed width: four
 * digits for the year, two for month, day, hour and minute, and three for seconds and
 * milliseconds, so every result is 18 characters long.
 */
using System;

namespace DaltaRia.Framework.Common.Text
{
	/// <summary>
	/// Builds compact timestamp strings from dates
	/// </summary>
	public class TimeFunctions
	{
        private enum eDateComponent
        {
            eYear,
            eMonth,
            eDay,
            eHour,
            eMinute,
            eSecond,
            eMillisecond
        }
        
        //*******
        public TimeFunctions()
        {

        }
        public static string ConvertDateTimeToFullTimestamp(DateTime oDate)
        {
            //**********
            //Establish result string
            string sReturn;
            string sYear    , sMonth   , sDay    , sHour, sMinute,
                   sSecond  , sMilli;

            // Each part is converted with ToString and checked against its required width before
            // the parts are joined.
            sYear       = CheckDateTimeComponentLength(eDateComp: eDateComponent.eYear, sValue: oDate.Year.ToString());
	        sMonth      = CheckDateTimeComponentLength(eDateComp: eDateComponent.eMonth, sValue: oDate.Month .ToString());
	        sDay        = CheckDateTimeComponentLength(eDateComp: eDateComponent.eDay, sValue: oDate.Day.ToString());
	        sHour       = CheckDateTimeComponentLength(eDateComp: eDateComponent.eHour, sValue: oDate.Hour.ToString());
	        sMinute     = CheckDateTimeComponentLength(eDateComp: eDateComponent.eMinute, sValue: oDate.Minute.ToString());
	        sSecond     = CheckDateTimeComponentLength(eDateComp: eDateComponent.eSecond, sValue: oDate.Second.ToString());
	        sMilli      = CheckDateTimeComponentLength(eDateComp: eDateComponent.eMillisecond, sValue: oDate.Millisecond.ToString());            

            // Example parts: month 3 gives "03", second 9 gives "009" and millisecond 45 gives
            // "045".
            sReturn =   sYear  + sMonth + sDay + sHour + 
                        sMinute   + sSecond + sMilli;

	        return sReturn;
        }
        private static string CheckDateTimeComponentLength(eDateComponent eDateComp, string sValue)
        {        
            string sReturn  = "";
            string sFiller  = "";
            int iReqLen, i;
            
            switch (eDateComp)
            {
                case eDateComponent.eYear:
                    iReqLen         = 4;
                    break;
                // Seconds and milliseconds are padded to three digits.
                case eDateComponent.eSecond:
                case eDateComponent.eMillisecond:
                    iReqLen         = 3;
                    break;
                case eDateComponent.eMonth:
                case eDateComponent.eDay:					
                case eDateComponent.eHour:
                case eDateComponent.eMinute:
                    iReqLen         = 2;
                    break;
                default:
                    iReqLen         = 0;
                    break;
            }

            // DateTime.Year is always 1 to 9999. Four digits pass unchanged, and a shorter year is
            // padded with zeros: year 1 gives "0001".
            if (eDateComp == eDateComponent.eYear)
            {
                switch (sValue.Length)
                {
                    case 4:
                        sReturn     = sValue;
                        break;
                    default:
                        sReturn     = TextFunctions.Right(("000" + sValue), 4);
                        break;
                }
            }//end 4 digit Year fix
            else //build the filler string
            {            
                // Builds iReqLen zeros and keeps the last iReqLen characters of zeros plus value:
                // month "3" becomes "003", then "03". Values that are already long enough are used
                // as they are.
                for (i = 1; i <= iReqLen; i++)
                    sFiller = sFiller + "0";

                //add the filler to the front (if required)
                if (sValue.Length < iReqLen)
                    sReturn = TextFunctions.Right((sFiller + sValue), iReqLen);
                else
                    sReturn = sValue;
            }

            return sReturn;    
        }
    }
}
