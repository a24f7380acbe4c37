/*
 * Column positions 0 (name, the key) and 1 (value, the css file location) for theme lookup rows.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the theme values.
	/// </summary>
	public class ThemeConstants
	{
        // css file constants
        public const int CSS_COLUMN_NAME    = 0; //the primary key
        public const int CSS_COLUMN_VALUE   = 1; //the persistant css file location

		public ThemeConstants()
		{
		}
	}
}
