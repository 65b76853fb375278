/*
 * Stores objects under string keys. Contains scans all keys with exact, case-sensitive string
 * equality through Array.IndexOf, and the indexer reads null for an absent key.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Collections.Specialized;
	using System.Web;
	using System.Xml.Serialization;

	public class NameObjectCollection : NameObjectCollectionBase
	{
		#region Contains

		public bool Contains(string name)
		{
			return Array.IndexOf(this.BaseGetAllKeys(), name) != -1;
		}

		#endregion

		#region Indexer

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

		#endregion
	}
}
