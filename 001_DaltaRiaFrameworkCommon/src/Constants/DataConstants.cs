/*
 * Attribute names, XMLValue and XMLKey, used when searching XML for values and keys.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the DataConstants used.
	/// </summary>
	public class DataConstants
	{
		public DataConstants()
		{
		}

        public static readonly string XMLSEARCH_VALUE_ATTR  = "XMLValue";
        public static readonly string XMLSEARCH_KEY_ATTR    = "XMLKey";
	}
}
