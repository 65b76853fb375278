namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Collections;

	/// <summary>
	/// Child node collection of a hierarchical link node. A node can be found by position or by its
	/// QueryID, and a lookup by QueryID returns null when no node matches.
	/// </summary>
	public interface IHierarchicalLinkNodes: IEnumerable
	{
		/// <summary>
		/// Gets a value specifying whether collection is empty.
		/// (Uses counter instead of Count when possible)
		/// </summary>
		bool IsEmpty { get; }

		/// <summary>
		/// Adds child node to the end of collection and returns it's instance.
		/// </summary>
		/// <returns></returns>
		IHierarchicalLinkNode Add();

		/// <summary>
		/// Adds already created node to the end of collection.
		/// </summary>
		/// <returns></returns>
		void Add(IHierarchicalLinkNode node);

		/// <summary>
		/// Inserts child node to the specified position and returns it's instance.
		/// </summary>
		/// <param name="index"></param>
		/// <returns></returns>
		IHierarchicalLinkNode Insert(int index);

		/// <summary>
		/// Inserts already created node to the specified position.
		/// </summary>
		/// <param name="index"></param>
		/// <param name="node"></param>
		void Insert(int index, IHierarchicalLinkNode node);

		/// <summary>
		/// Removes specified node from collection.
		/// </summary>
		/// <param name="node"></param>
		void Remove(IHierarchicalLinkNode node);

		/// <summary>
		/// Removes node at specified position.
		/// </summary>
		/// <param name="index"></param>
		IHierarchicalLinkNode RemoveAt(int index);

		/// <summary>
		/// Removes all children.
		/// </summary>
		void Clear();

		/// <summary>
		/// Returns node with specified query id. If there is no such node in the collection,
		/// it returns null reference.
		/// </summary>
		/// <param name="id"></param>
		/// <returns></returns>
		IHierarchicalLinkNode Find(string id);

		/// <summary>
		/// Gets count of child nodes.
		/// </summary>
		int Count { get; }

		/// <summary>
		/// Gets a child node by it's QueryID. If node whith specified id
		/// does not exists, null is returned.
		/// </summary>
		IHierarchicalLinkNode this[string id] { get; }

		/// <summary>
		/// Gets a child node by it's position in collection.
		/// </summary>
		IHierarchicalLinkNode this[int index] { get; }

		/// <summary>
		/// Returns the position of the given node in this collection.
		/// </summary>
		int IndexOf(IHierarchicalLinkNode node);

		/// <summary>
		/// Returns the position of the child whose QueryID matches the given identifier.
		/// </summary>
		int IndexOf(string QueryID);
	}
}
