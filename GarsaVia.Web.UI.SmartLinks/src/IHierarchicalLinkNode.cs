namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

	/// <summary>
	/// Contract for one node of a hierarchical link tree. Each node holds its own child collection,
	/// parent and owning link, so a tree can be walked both up and down. It is not CLS compliant,
	/// so callers in languages that need CLS compliance may not be able to use it.
	/// </summary>
	[CLSCompliant(false)]
	public interface IHierarchicalLinkNode: ISimpleSmartLink
	{
		/// <summary>
		/// Gets a value specifying whether identification has been defined
		/// for this node yet.
		/// </summary>
		bool IsQueryIDDefined { get; }

		/// <summary>
		/// Gets or sets a value specifying whether node is to be non selectable;
		/// Non selectable nodes are used just to bring tree view (menu) structure,
		/// they are being rendered without any clientside behaviors.
		/// Child nodes collapse if this flag is set.
		/// </summary>
		bool NonSelectable { get; set; }

		/// <summary>
		/// Returns node state object.
		/// </summary>
		/// <returns></returns>
		object Save();

		/// <summary>
		/// Restores node state.
		/// </summary>
		/// <param name="state"></param>
		void Load(object state);

		/// <summary>
		/// Gets or sets custom type. This can be used as style indicator (see templates).
		/// </summary>
		string CustomType { get; set; }

		/// <summary>
		/// Gets or sets the current node data item.
		/// </summary>
		object DataItem { get; set; }

		/// <summary>
		/// Gets or sets a value specifying whether node is to be rendered.
		/// </summary>
		bool Visible { get; set; }

		///<summary>
		/// Gets or sets URL used as a root of relative URLs. 
		///</summary>
		string DataBoundUrlRoot { get; set; }

		/// <summary>
		/// Gets a collection of child links.
		/// </summary>
		IHierarchicalLinkNodes Nodes { get; }

		/// <summary>
		/// Returns evaluated value specified as ($name). This mechanizm is used
		/// when applying clientside behaviors using OnInteracive elevent model.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		/// <param name="inherited"></param>
		/// <returns></returns>
		bool Eval(string name, ref object value, bool inherited);

		/// <summary>
		/// Checks whether specified node is child node.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		bool IsChild(IHierarchicalLinkNode node);

		/// <summary>
		/// Gets link parent.
		/// </summary>
		IHierarchicalLinkNode Parent { get; }

		/// <summary>
		/// Gets owner link instance.
		/// </summary>
		IHierarchicalLink Owner { get; }

		/// <summary>
		/// Returns overlaped value with given name.
		/// </summary>
		/// <param name="valueName"></param>
		/// <param name="defaultValue"></param>
		/// <param name="inherited"></param>
		/// <returns></returns>
		object GetValue(string valueName, object defaultValue, bool inherited);
	}
}
