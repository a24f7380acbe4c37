/*
 * Integer identifiers, numbered 1 to 12 without gaps, for the page script-variable controls: the
 * crime search top and bottom, layer index, page name, three feet values, the extent minimum and
 * maximum X and Y, and Z.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the ControlConstants used.
	/// </summary>
	public class ControlConstants
	{
        // Page_JSVarControls list
        public const int CONTROL_JS_CRIMESEARCH_TOP     = 1;
        public const int CONTROL_JS_VAR_LYR_CRIMEIDX    = 2;
        public const int CONTROL_JS_VAR_GEN_PAGE_NAME   = 3;
        public const int CONTROL_JS_VAR_FEET_ADDY       = 4;
        public const int CONTROL_JS_VAR_FEET_LM         = 5;
        public const int CONTROL_JS_VAR_FEET_B          = 6;
        public const int CONTROL_JS_CRIMESEARCH_BOTTOM  = 7;
        public const int CONTROL_JS_EMIN_X              = 8;
        public const int CONTROL_JS_EMAX_X              = 9;
        public const int CONTROL_JS_EMIN_Y              = 10;
        public const int CONTROL_JS_EMAX_Y              = 11;
        public const int CONTROL_JS_Z                   = 12;

		public ControlConstants()
		{
		}
	}
}
