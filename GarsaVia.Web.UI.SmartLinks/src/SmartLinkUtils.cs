/*
 * Static helpers for boolean conversion, the assembly version string, URLs under cookieless
 * sessions, estimating text width with System.Drawing, script wrappers and escaping, reflection
 * lookup of members, and finding the nearest container of a control.
 */
namespace GarsaVia.Web.UI.SmartLinks 
{
	using System;
	using System.Web;
	using System.Web.UI;
	using System.Drawing;
	using System.Reflection;

	public class SmartLinkUtils
	{
		private SmartLinkUtils()
		{
		}

		/// <summary>
		/// Strings go through bool.Parse, so "true" in any case works and other text throws
		/// FormatException. Other IConvertible values convert, so 0 gives false and 5 gives true. A
		/// null or non-convertible value throws ArgumentException.
		/// </summary>
		public static bool ToBoolean(object value)
		{
			if (value is string)
				return bool.Parse((string)value);

			IConvertible iconv = value as IConvertible;
			if (iconv != null)
				return iconv.ToBoolean(null);

			throw new ArgumentException();
		}

		#region Version

		private static string version = null;
		/// <summary>
		/// Takes the text between "Version=" and the next comma in the assembly's full name, so
		/// "Name, Version=a.b.c.d, Culture=…" gives "a.b.c.d". The result is cached statically.
		/// </summary>
		public static string Version
		{
			get
			{
				if (version == null)
				{
					version = typeof(SmartLinkUtils).Assembly.FullName;
					version = version.Substring(version.IndexOf("Version=") + 8);
					version = version.Substring(0, version.IndexOf(","));
				}

				return version;
			}
		}

		#endregion

		#region NormalizeUrl

		public static string MakeRelative(Uri baseUri, bool isCookieless, string url)
		{
			if (url == null)
				return null;

			if (!isCookieless)
				return url;

			int i = url.IndexOf('?');

			string queryString = "";
			if (i != -1)
			{
				queryString = url.Substring(i);
				url = url.Substring(0, i);
			}

			if (isCookieless)
				baseUri = new Uri(
					baseUri.Scheme + "://" + baseUri.Host +
					(baseUri.IsDefaultPort ? "" : ":" + baseUri.Port) +
					SmartLinkUtils.CleanUrlFromSessionID(baseUri.PathAndQuery));

			Uri uri = new Uri(
				baseUri.Scheme + "://" + baseUri.Host +
				(baseUri.IsDefaultPort ? "" : ":" + baseUri.Port) +
				(url == string.Empty ? baseUri.AbsolutePath : url[0] == '/' ? url : "/" + url));

			string normalizedUrl = baseUri.MakeRelative(uri) + queryString;
			// An empty relative form falls back to the base's query, for example "?a=1", or else
			// to its last path segment, for example "p.aspx".
			if (normalizedUrl == string.Empty)
			{
				normalizedUrl = baseUri.PathAndQuery;
				i = normalizedUrl.IndexOf('?');
				if (i != -1)
					normalizedUrl = normalizedUrl.Substring(i);

				i = normalizedUrl.StartsWith("?") ? -1 : normalizedUrl.LastIndexOf('/');
				if (i != -1)
					normalizedUrl = normalizedUrl.Substring(i + 1);
			}

			return normalizedUrl;
		}

		#endregion

		#region CleanUrlFromSessionID

		/// <summary>
		/// Cuts from "/(" through ")/" and keeps one slash, so "/app/(abc)/p.aspx" becomes
		/// "/app/p.aspx". Null, empty and unmatched URLs are returned as they are.
		/// </summary>
		public static string CleanUrlFromSessionID(string url)
		{
			if (url == null || url == string.Empty)
				return url;

			int i1 = url.IndexOf("/(");
			if (i1 == -1)
				return url;

			int i2 = url.IndexOf(")/");
			if (i2 == -1)
				return url;

			return url.Substring(0, i1 + 1) + url.Substring(i2 + 2);
		}

		#endregion

		#region CalcStringLength

		public static int CalcStringLength(string text, string fontFamily, int fontSize)
		{
			return CalcStringLength(text, fontFamily, fontSize, FontStyle.Regular, 1.15f);
		}

		public static int CalcStringLength(string text, string fontFamily, int fontSize, FontStyle style)
		{
			return CalcStringLength(text, fontFamily, fontSize, style, 1.15f);
		}

		public static int CalcStringLength(string text, string fontFamily, int fontSize, float f)
		{
			return CalcStringLength(text, fontFamily, fontSize, FontStyle.Regular, f);
		}

		/// <summary>
		/// The text is measured at 100 points in the first family of a comma list, or Arial when
		/// none is given. The width-to-height ratio is scaled by fontSize, one is added per
		/// character, and the sum is multiplied by f. For example, ratio 2.0, size 10 and 5
		/// characters give (20 + 5) × 1.15 = 28.75, returned as 28.
		/// </summary>
		public static int CalcStringLength(string text, string fontFamily, int fontSize, FontStyle style, float f)
		{
			if (text == null)
				return 0;

			text = text.Trim();

			Bitmap bitmap = new Bitmap (1, 1);
			Graphics g = Graphics.FromImage (bitmap);
			string ff = (fontFamily == null ? "Arial" : fontFamily.Split(',')[0].Trim());

			Font font = new Font (ff, 100.0f, style);
			SizeF sizef = g.MeasureString (text, font);

			font.Dispose();
			g.Dispose();
			bitmap.Dispose();

			return (int)((fontSize * (sizef.Width / sizef.Height) + text.Length) * f);
		}

		#endregion

		public static string BeginScript
		{
			get
			{
				return "<script language=\"javascript\"><!--\n";
			}
		}

		public static string EndScript
		{
			get
			{
				return "\n//--></script>";
			}
		}

		/// <summary>
		/// The text for the inside of a quoted JavaScript string in a script block: backslash,
		/// quotes and line breaks escaped, and the slash of a closing tag too, so the text cannot
		/// end the block.
		/// </summary>
		public static string ScriptString(string text)
		{
			return text.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("'", "\\'").Replace("\r", "\\r").Replace("\n", "\\n").Replace("</", "<\\/");
		}

		/// <summary>
		/// GetMember's default binding finds only public members. An overloaded name counts as
		/// ambiguous and throws, as does a missing one.
		/// </summary>
		public static MemberInfo GetMemberByName(object instance, string name)
		{
			MemberInfo[] infos = instance.GetType().GetMember(name);

			if (infos.Length == 0)
				throw new ArgumentException("Unexpected member name");

			if (infos.Length > 1)
				throw new ArgumentException("Ambigious member name");

			return infos[0];
		}

		/// <summary>
		/// Starts with the control itself, so a container returns itself. When no ancestor is a
		/// container, it returns the request's root context, or the design-time one when the
		/// context is null.
		/// </summary>
		public static ISmartLinkContainer FindContainer(Control ctrl, HttpContext context)
		{
			Control start = ctrl;
			while (ctrl != null && (ctrl as ISmartLinkContainer) == null)
				ctrl = ctrl.Parent;

			if (ctrl == null)
				return RootContext.GetContext(context, start == null ? null : start.Page);

			return (ISmartLinkContainer)ctrl;
		}

	}
}
