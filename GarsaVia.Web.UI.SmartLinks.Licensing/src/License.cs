using System;
using System.ComponentModel;

namespace GarsaVia.Web.UI.SmartLinks.Licensing
{
	/// <summary>
	/// A license whose key is the full name of the licensed type; it holds no unmanaged resources,
	/// so Dispose does nothing.
	/// </summary>
	public class License : System.ComponentModel.License
	{
		private Type type;

		/// <summary>
		/// Initailizes a new instance of the License object with the type of the object.
		/// </summary>
		public License(Type type)
		{
			this.type = type;
		}

		/// <summary>
		/// Disposes the License object.
		/// </summary>
		public override void Dispose()
		{}

		/// <summary>
		/// Gets a license key for the license object.
		/// </summary>
		public override string LicenseKey
		{
			get
			{
				return this.type.FullName;
			}
		}
	}
}
