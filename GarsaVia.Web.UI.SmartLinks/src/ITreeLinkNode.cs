namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Summary description for ITreeLinkNode.
	/// </summary>
	public interface ITreeLinkNode: IHierarchicalLinkNode
	{
		/// <summary>
		/// Whether the tree node shows its children expanded.
		/// </summary>
		bool Expanded { get; set; }
	}
}
