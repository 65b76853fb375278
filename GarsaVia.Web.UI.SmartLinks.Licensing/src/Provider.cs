/*
 * Decides whether a component type gets a license by checking RSA-signed license strings stored in
 * the application's appSettings. GetLicense reaches the component's RootContext and its
 * HttpContext by reflection, then tries the product-wide setting and falls back to a setting
 * chosen by the component's full class name. CheckLicense parses the hex signature and verifies it
 * with a public key loaded from an embedded resource. On success it calls RegisterScriptBlock on
 * the root context and returns a License keyed by the type's full name.
 */
using System;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.ComponentModel;
using System.Runtime.Serialization.Formatters.Binary;
using System.Configuration;

namespace GarsaVia.Web.UI.SmartLinks.Licensing
{
	public class Provider : LicenseProvider
	{
		/// <summary>
		/// Returns true only if signature is a valid RSA signature over the SHA1 hash of data under
		/// the imported public key.
		/// </summary>
		private bool Validate(byte[] signature, byte[] data, RSAParameters RSAKeyInfo) 
		{
			// Create a new instance of RSACryptoServiceProvider.
			using(RSACryptoServiceProvider RSAalg = new RSACryptoServiceProvider(512))
			{
				RSAalg.ImportParameters(RSAKeyInfo);

				// Verify the data using the signature.  Pass a new instance of SHA1CryptoServiceProvider
				// to specify the use of SHA1 for hashing.
				return RSAalg.VerifyData(data, new SHA1CryptoServiceProvider(), signature);
			}
		}

		private RSAParameters LoadKey()
		{
			BinaryFormatter binaryFormatter = new BinaryFormatter();
			// The public key is an RSAParameters value serialized with BinaryFormatter and stored
			// as this manifest resource.
			Stream source = this.GetType().Assembly.GetManifestResourceStream("smartlinks.public");
			try
			{
				return (RSAParameters)binaryFormatter.Deserialize(source);
			}
			finally
			{
				// Closed in finally so the resource stream is released even when deserialization
				// throws.
				source.Close();
			}
		}

		/// <summary>
		/// Returns null when the setting is absent, throws ArgumentException when the signature
		/// fails, and otherwise registers a script block and returns a License.
		/// </summary>
		private License CheckLicense(string key, Type type, string name, HttpContext httpContext, object smartlinks)
		{
			// get license string
			string o = System.Configuration.ConfigurationSettings.AppSettings[key];
			
			if (o == null) 
			{
				return null;
			}

			// convert hex to byte string
			byte[] signature = new byte[(o.Length-10)/2];
			// The first ten characters are a prefix, and the signed data is the setting name
			// followed by that prefix, encoded as UTF-16. The rest is hex, two characters per
			// byte, so an odd-length tail makes o[i+1] run past the end.
			for (int i = 10; i < o.Length ; i+=2) {
				char	c1 = o[i],
						c2 = o[i+1];

				// A character above '9' counts as 10 plus its offset from 'A', so only uppercase
				// letters decode correctly; for "A3", 10*16 + 3 = 163.
				signature[(i-10)/2] = (byte) (((c1 > '9' ? (10 + c1 - 'A') : (c1-'0'))*16) + (c2 > '9' ? (10 + c2 - 'A') : (c2-'0')));
			}

			// get key info
			RSAParameters RSAKeyInfo = this.LoadKey();

			// act licensed product and get id from license with signed data
			if (!this.Validate(signature, Encoding.Unicode.GetBytes(key + o.Substring(0, 10)),  RSAKeyInfo)) 
			{
				throw new ArgumentException();
			}

			// Asks the component root, by reflection, to run RegisterScriptBlock with the class
			// name as both arguments.
			smartlinks.GetType().GetMethod("RegisterScriptBlock", new Type[] {typeof(string), typeof(string)}).Invoke(smartlinks, new object[] {name, name});

			return new License(type);
		}
		
		/// <summary>
		/// Gets a license object for the requested component.
		/// </summary>
		public override System.ComponentModel.License GetLicense(LicenseContext context, 
			Type type, object instance, bool allowExceptions)
		{
			DateTime begin_time = DateTime.Now;

			// uninteressted to SmartLinks control class or other objects, get httpContext object from smartlinks object
			PropertyInfo propertyInfo = instance.GetType().GetProperty("RootContext");
			// The instance must expose a RootContext property whose value has an HttpContext
			// property, or this lookup throws.
			object rootContext = propertyInfo.GetValue(instance, new object[] {});
			PropertyInfo propertyInfoHttpContext = rootContext.GetType().GetProperty("HttpContext");
			HttpContext httpContext = (HttpContext) propertyInfoHttpContext.GetValue(rootContext, new object[] {});

			string classname = type.FullName;
			// A product-wide license covers every component class, so it is tried before the
			// per-class settings.
			License license = this.CheckLicense("SmartLinksFrameworkPROLicense", type, classname, httpContext, rootContext);
			if(license != null)
			{
				return license;
			}

			// check license agreement about SmartLinks/NET components
			if (classname == "GarsaVia.Web.UI.SmartLinks.MenuLinkCore")
			{
				// The per-class result is returned as is, including null when that setting is
				// missing.
				return this.CheckLicense("MenuLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.TreeLinkCore")
			{
				return this.CheckLicense("TreeLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.DirectoryLinkCore")
			{
				return this.CheckLicense("DirectoryLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.TaskPanelLinkCore")
			{
				return this.CheckLicense("TaskPanelLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.PanelLinkCore")
			{
				return this.CheckLicense("PanelLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.SmartHyperLinkCore")
			{
				return this.CheckLicense("SmartHyperLinkLicense", type, classname, httpContext, rootContext);
			}

			if (classname == "GarsaVia.Web.UI.SmartLinks.SmartLinkContainerCore")
			{
				return this.CheckLicense("SmartLinkContainerLicense", type, classname, httpContext, rootContext);
			}

			// Any other class name gets no license.
			return null;
		}
	}
}
