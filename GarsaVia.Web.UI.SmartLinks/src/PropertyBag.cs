/*
 * Stores objects by name: reading an absent name gives null, and setting either adds the name or
 * overwrites its value.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Collections.Specialized;
	using System.Web;
	using System.Xml.Serialization;

	public class PropertyBag : NameObjectCollectionBase
	{
		public object this[string name]
		{
			get
			{
				return BaseGet(name);
			}

			set
			{
				BaseSet(name, value);
			}
		}
	}
}
