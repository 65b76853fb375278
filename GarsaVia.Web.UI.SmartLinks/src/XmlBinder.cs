/*
 * Reads a named value from a data item: an XmlNode's attribute if the item is an XmlNode,
 * otherwise DataBinder.Eval, falling back to a public field found by reflection.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Xml;
	using System.Web.UI;
	using System.Reflection;

	public class XmlBinder
	{
		private XmlBinder()
		{
		}

		/// <summary>
		/// Any exception from the lookup is swallowed; a public field of that name is tried next,
		/// and otherwise defaultValue is returned.
		/// </summary>
		public static object Eval(object node, string name, object defaultValue)
		{
			try
			{
				return Eval(node, name);
			}
			catch
			{
				if(node != null)
				{
					FieldInfo field = node.GetType().GetField(name);

					if(field != null)
						return field.GetValue(node);
				}

				return defaultValue;
			}
		}


		public static object Eval(object node, string name)
		{
			if(node is XmlNode)
			{
				XmlAttribute xmlAttr = ((XmlNode)node).Attributes[name];
				
				// A missing XML attribute throws here, with no field fallback.
				if(xmlAttr == null)
					throw new ArgumentException("Attribute \"" + name + "\" not found for " + node + ", named=" + ((XmlNode)node).Name + ".");

				return xmlAttr.Value;
			}

			try
			{
				return DataBinder.Eval(node, name);
			}
			catch
			{
				if(node == null)
					throw;

				FieldInfo field = node.GetType().GetField(name);
				
				if(field == null)
					throw;

				return field.GetValue(node);
			}
		}
	}
}
