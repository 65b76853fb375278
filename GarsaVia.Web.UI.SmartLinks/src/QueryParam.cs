/*
 * Holds one query-string parameter and writes it in URL form, with an optional attribute joined to
 * the value by a plus sign.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Text;
	using System.Xml.Serialization;
	using System.Web;
	using System.Web.UI;

	/// <summary>
	/// Query parameter as name and value, with an optional attribute.
	/// </summary>
	public class QueryParam
	{
		private string name, value;

		#region Constructors

		/// <summary>
		/// Copies name, value and attribute from the source, which must not be null.
		/// </summary>
		public QueryParam(QueryParam param) : this(param.Name, param.Value)
		{
			this.Attribute = param.Attribute;
		}

		public QueryParam(string name, string value)
		{
			this.name = name;
			this.value = value;
		}

		public QueryParam(string name, string value, string attribute) : this(name, value)
		{
			this.Attribute = attribute;
		}

		#endregion

		#region Name and Value

		public string Name 
		{
			get
			{
				return name;
			}

			set
			{
				name = value;
			}
		}

		public string Value
		{
			get
			{
				return this.value;
			}

			set
			{
				this.value = value;
			}
		}

		#endregion

		#region Attributes

		public string Attribute = null;

		#endregion

		#region ToString

		/// <summary>
		/// Name, value and attribute are each URL-encoded. With name "a": value "x" and attribute
		/// "b" give "a=x+b"; an empty value with attribute "b" gives "a=b"; an empty value with no
		/// attribute gives "a"; a null value with no attribute gives "a=", because null is not the
		/// empty string.
		/// </summary>
		public override string ToString()
		{
			StringBuilder sb = new StringBuilder(HttpUtility.UrlEncode(Name));

			if (this.Value != string.Empty || this.Attribute != null)
			{
				sb.Append('=');
				sb.Append(HttpUtility.UrlEncode(this.Value));

				if (this.Attribute != null)
				{
					if (this.Value != null && this.Value != string.Empty)
						sb.Append('+');

					sb.Append(HttpUtility.UrlEncode(this.Attribute));
				}
			}

			return sb.ToString();
		}

		#endregion
	}
}
