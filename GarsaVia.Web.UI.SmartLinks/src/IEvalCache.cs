/*
 * Name-keyed cache of objects with a Contains check and an indexer.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	public interface IEvalCache
	{
		bool Contains(string name);
		
		object this[string name]
		{
			get;

			set;
		}
	}
}
