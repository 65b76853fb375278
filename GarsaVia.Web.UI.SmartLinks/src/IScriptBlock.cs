/*
 * Pairs a script body, built on request, with the identifier it is keyed by.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public interface IScriptBlock
	{
		string GetScriptBody();

		string ScriptID { get; }
	}
}
