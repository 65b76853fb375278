/*
 * Allocates integer slots and client names, and maps a slot to its expression string.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public interface IClientSideScriptingSupport
	{
		int AllocateInstanceSlot();
		string GetInstanceExpression(int slot);
		string AllocateClientSideName();
	}
}
