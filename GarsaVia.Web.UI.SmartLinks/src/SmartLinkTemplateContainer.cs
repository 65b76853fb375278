using System;
using System.ComponentModel;
using System.Reflection;
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Template container that serves the properties of a smart link.
	/// </summary>
	[ToolboxItem(false)]
	public class SmartLinkTemplateContainer : Control, INamingContainer
	{
		protected ISmartLink smartLink;
		private Type smartLinkType;
		/// <summary>
		/// Property values are cached per container for its lifetime, so later changes to the smart
		/// link are not seen by the same container.
		/// </summary>
		private NameObjectCollection cache = new NameObjectCollection();

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="smartLink">The smartlink whose properties this container will serve.</param>
		public SmartLinkTemplateContainer(ISmartLink smartLink)
		{
			this.smartLink = smartLink;
			this.smartLinkType = this.smartLink.GetType();
		}

		/// <summary>
		/// Gets the smart link whose properties this container is serving.
		/// </summary>
		/// <value>The smart link.</value>
		protected ISmartLink SmartLink
		{
			get { return smartLink; }
		}

		/// <summary>
		/// Gets the specified property.
		/// </summary>
		/// <param name="prop">The property to get.</param>
		/// <returns>An object representing the fetched property.</returns>
		public virtual object Eval(string prop)
		{
			object obj = cache[prop];

			// Null values and names with no matching public member are cached as null, which
			// counts as a miss, so they are looked up again on every call.
			if (obj == null)
			{
				// first check public properties
				PropertyInfo padInfo = this.smartLinkType.GetProperty(prop);

				// then check public fields
				if (padInfo != null)
				{
					// Throws for indexed properties, since no index arguments are passed.
					obj = padInfo.GetValue(smartLink, null);
				}
				else
				{
					FieldInfo fInfo = this.smartLinkType.GetField(prop);

					if (fInfo != null)
					{
						obj = fInfo.GetValue(this.smartLink);
					}
				}

				this.cache[prop] = obj;
			}

			return obj;
		}
	}
}
