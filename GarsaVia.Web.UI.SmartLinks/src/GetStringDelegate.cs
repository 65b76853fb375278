/*
 * Parameterless delegate returning a string; the wrappers' GetCSSFile property uses this type.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate string GetStringDelegate();
}
