/*
 * Ties a control to its core: initialise it, read or write named values, and reach Core and
 * Element.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public interface IControl
	{
		void InitCore(ISmartLinkCore coreInstance);
		
		object GetCoreValue(string name);
		
		void SetCoreValue(string name, object value);
		

		object Core
		{
			get;
		}

		IElement Element
		{
			get;
		}
	}
}
