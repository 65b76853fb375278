/*
 * Keeps query parameters in order, with repeated names allowed, and builds the query string from
 * them. Lookups by name scan from the start and return the first match. Name-and-value lookups
 * step through the matches for that name one after another.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Text;
	using System.Collections;
	using System.Web;

	// QueryParamCollection works like collections those are
	// derived from CollectionBase. It adds some other features to
	// work queries/urls.
	public class QueryParamCollection : CollectionBase, IQueryParameters
	{
		#region Properties

		/// <summary>
		/// Joins the URL form of each parameter with '&amp;', as in "a=1&amp;b". An empty
		/// collection gives an empty string.
		/// </summary>
		public string Query
		{
			get
			{
				StringBuilder sb = new StringBuilder();

				foreach(QueryParam param in this)
				{
					if (sb.Length > 0)
						sb.Append('&');

					sb.Append(param.ToString());
				}

				return sb.ToString();
			}
		}

		#endregion Properties

		#region Indexer

		public QueryParam this[int index]
		{
			get
			{
				return ((QueryParam)(List[index]));
			}
		}

		public QueryParam this[string name]
		{
			get
			{
				int i = IndexOf(name);
				if (i != -1)
					return (QueryParam)InnerList[i];

				return null;
			}
		}

		/// <summary>
		/// A parameter whose value is null also matches an empty value argument, because &amp;&amp;
		/// binds tighter than ||. IndexOf(name, value) does not make that match.
		/// </summary>
		public QueryParam this[string name, string value]
		{
			get
			{
				for(int i = IndexOf(name); i != -1; i = IndexOf(name, i + 1))
				{
					if (this[i].Value == value || this[i].Value == null && value == string.Empty)
						return this[i];
				}

				return null;
			}
		}

		#endregion

		#region Generic Collection API

		public void Add(QueryParam param)
		{
			InnerList.Add(param);
		}

		public void Add(string name, string value)
		{
			Add(new QueryParam(name, value));
		}

		public void Replace(QueryParam param)
		{
			Replace(param.Name, param);
		}

		/// <summary>
		/// Removes every parameter with that name and then appends the new one at the end, so its
		/// position changes.
		/// </summary>
		public void Replace(string name, QueryParam param)
		{
			Remove(name);
			Add(param);
		}

		/// <summary>
		/// Acts only when the exact name and value are already present. The first such entry is
		/// removed, and the new parameter, with its attribute, is appended.
		/// </summary>
		public void ReplaceAttributes(QueryParam param)
		{
			if (IndexOf(param.Name, param.Value) != -1)
			{
				Remove(param.Name, param.Value);
				Add(param);
			}
		}

		/// <summary>
		/// Matches by name and value, not by reference, and removes only the first match.
		/// </summary>
		public void Remove(QueryParam param)
		{
			int i = IndexOf(param);
			if (i != -1)
				List.RemoveAt(i);
		}

		public int IndexOf(string name)
		{
			return IndexOf(name, 0);
		}

		public int IndexOf(QueryParam param)
		{
			return IndexOf(param.Name, param.Value);
		}

		public int IndexOf(string name, string value)
		{
			int index = IndexOf(name, 0);
			for(;index != -1 && this[index].Value != value; index = IndexOf(name, index + 1))
				;

			return index;
		}

		public int IndexOf(string name, int index)
		{
			for(;index < List.Count; index++)
			{
				if (((QueryParam)(List[index])).Name == name)
					return index;
			}

			return -1;
		}

		public void Remove(string name)
		{
			int i;
			while ((i = IndexOf(name)) != -1)
				RemoveAt(i);
		}

		public void Remove(string name, string value)
		{
			foreach(QueryParam param in this)
			{
				if (param.Name == name && param.Value == value)
				{
					Remove(param);
					// Leaving the loop right after one removal means the enumerator is never
					// advanced over the changed list, which would throw.
					break;
				}
			}
		}

		#endregion Generic Collection API
	}
}
