/*
 * Delegate taking one data item and returning an object for it.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public delegate object GetChildren(object dataItem);
}
