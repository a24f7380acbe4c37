/*
 * Thin wrappers over String.Substring that take a count from the left, from the right or from a
 * given index. A null string, or a count or index outside the string, throws the usual Substring
 * exceptions instead of being clamped.
 */
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Logging;

namespace DaltaRia.Framework.Common.Text
{
	/// <summary>
	/// Substring helpers used for text manipulation
	/// </summary>
	public class TextFunctions
	{
		// constructor(s)
		public TextFunctions()
		{
		}

		//----------------------------------------
		// text manipulation
		public static string Left(string param, int length)
		{
			//we start at 0 since we want to get the characters starting from the
			//left and with the specified lenght and assign it to a variable
			string result = param.Substring(0,length);
			//return the result of the operation
			return result;
		}
		/// <summary>
		/// Right("007", 2) starts at index 3 - 2 = 1 and gives "07"; a length larger than the
		/// string makes the start negative and throws.
		/// </summary>
		public static string Right(string param, int length)
		{
			//start at the index based on the lenght of the sting minus
			//the specified lenght and assign it a variable
			string result = param.Substring(param.Length - length, length);
			//return the result of the operation
			return result;
		}
		/// <summary>
		/// startIndex is zero-based, unlike the one-based Mid of older Basic dialects.
		/// </summary>
		public static string Mid(string param, int startIndex, int length)
		{
			//start at the specified index in the string ang get N number of
			//characters depending on the lenght and assign it to a variable
			string result = param.Substring(startIndex, length);
			//return the result of the operation
			return result;
		}
		/// <summary>
		/// Returns everything from startIndex to the end, so startIndex equal to the length gives
		/// "".
		/// </summary>
		public static string Mid(string param, int startIndex)
		{
			//start at the specified index and return all characters after it
			//and assign it to a variable
			string result = param.Substring(startIndex);
			//return the result of the operation
			return result;
		}
	}
}
