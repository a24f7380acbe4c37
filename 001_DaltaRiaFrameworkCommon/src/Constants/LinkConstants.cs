/*
 * Relative paths, resolved one folder up under js, for the viewer's tab-set and crime-viewer
 * scripts.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the external link values.
	/// </summary>
	public class LinkConstants
	{
		public LinkConstants()
		{
		}

        //Viewer javascript references
        public static readonly string JS_CHILD_TABSET       = "../js/TabSet.js";
        public static readonly string JS_CRIME_VIEW         = "../js/CrimeViewer.js";
	}
}
