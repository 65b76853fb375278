/*
 * Extends UriBuilder with a parsed list of query parameters. Setting Query parses the raw query
 * into name, value and hidden-value entries, and callers edit those entries. Uri then rebuilds the
 * string from them, either relative to MakeRelative or absolute with the first startFrom
 * characters dropped.
 */
using System;
using System.Web;

namespace GarsaVia.Web.UI.SmartLinks
{
	public class _UriBuilder : UriBuilder
	{
		int startFrom = 0;

		Uri makeRelative = null;
		public Uri MakeRelative
		{
			get{
				return makeRelative;
			}
			set{
				makeRelative = value;
			}
		}

		public _UriBuilder(_UriBuilder uri) : base(((UriBuilder)uri).Uri)
		{
			startFrom = uri.startFrom;
			string query = uri.Query;
			if (query!="")
				Query = query;
		}

		/// <summary>
		/// Setting Query again runs ParseQuery, which base(uri) alone does not. Substring(1) drops
		/// the '?' that Uri.Query begins with.
		/// </summary>
		public _UriBuilder(Uri uri) : base(uri)
		{
			string query = uri.Query;
			if (query!="")
				Query = query.Substring(1);
		}

		public _UriBuilder(int from, Uri uri) : base(uri)
		{
			startFrom = from;
			string query = uri.Query;
			if (query!="")
				Query = query.Substring(1);
		}


		private IQueryParameters queryParams = new QueryParamCollection();
		private void ParseQuery()
		{
			// base.Query starts with '?', hence Substring(1). For "?a=1%202+x&b" this gives ("a",
			// "1 2", "x") and ("b", null, null).
			queryParams.Clear();
			string tQuery = base.Query;
			if (tQuery != "")
			{
				string[] parts1 = tQuery.Substring(1).Split(new char[]{'&'});
			
				string[] parts2;
				string value, hiddenValue;
				int index;
				foreach(string part1 in parts1)
				{
					// Text after a second '=' is dropped. A '+' is read as the start of the hidden
					// value, not as a space, and the hidden value is not URL-decoded.
					parts2 = part1.Split(new char[]{'='});
					value = null;
					hiddenValue = null;
					if (parts2.Length > 1)
					{
						index = parts2[1].IndexOf('+');
						if (index != -1)
						{
							value = HttpUtility.UrlDecode(parts2[1].Substring(0, index));
							hiddenValue = parts2[1].Substring(index + 1);
						}
						else
						{
							value = HttpUtility.UrlDecode(parts2[1]);
						}
					}
					queryParams.Add(new QueryParam(HttpUtility.UrlDecode(parts2[0]), value, hiddenValue));
				}
			}
		}

		public string Query
		{
			get
			{
				return QueryParams.Query;
			}
			set
			{
				base.Query = value;
				ParseQuery();
			}
		}
		
		public IQueryParameters QueryParams
		{
			get
			{
				return queryParams;
			}
		}

		/// <summary>
		/// With replace set, the matching parameter's attributes are updated. Otherwise it removes
		/// by name and value when a value is given, or by name alone.
		/// </summary>
		public static void CleanUri(_UriBuilder uri, QueryParam param, bool replace)
		{
			if (replace)
				uri.QueryParams.ReplaceAttributes(param);
			else
				if (param.Value != null)
					uri.QueryParams.Remove(param.Name, param.Value);
				else
					uri.QueryParams.Remove(param.Name);
		}

		/// <summary>
		/// With MakeRelative set, the result is relative to it, plus "?query" when the query is
		/// non-empty. Otherwise the rebuilt query is written back into base.Query and the absolute
		/// string is cut from startFrom.
		/// </summary>
		public string Uri
		{
			get
			{
				string tQuery = queryParams.Query;
				if (MakeRelative != null)
					return MakeRelative.MakeRelative(base.Uri) + ((tQuery == string.Empty || tQuery == null) ? "" : "?" + tQuery);
				base.Query = tQuery;
				return base.Uri.ToString().Substring(startFrom);
			}
		}
	}
}
