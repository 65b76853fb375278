namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

	/// <summary>
	/// Defines interface for hierarchical link descendats implementations.
	/// </summary>
	public interface IHierarchicalLinkCore: ISmartLinkCore, IHierarchicalLink
	{
		/// <summary>
		/// Demands data load for given node.
		/// </summary>
		/// <param name="node"></param>
		void Demand(IHierarchicalLinkNode node);

		/// <summary>
		/// Returns a string representation of the current state.
		/// </summary>
		string StateString { get; }

		/// <summary>
		/// Gets current node factory instance.
		/// </summary>
		CreateHierarchicalLinkNodeDelegate NodeFactory { get; }

		/// <summary>
		/// Creates next free query id.
		/// </summary>
		/// <returns></returns>
		string GetNextQueryID();

		/// <summary>
		/// Binds link to it's data source.
		/// </summary>
		void DataBind();

		/// <summary>
		/// Transforms ( if needed ) specified value.
		/// </summary>
		/// <param name="value"></param>
		/// <param name="baseUrl"></param>
		/// <returns></returns>
		string TransformRelativeValue(string value, string baseUrl);

		/// <summary>
		/// Transforms ( if needed ) specified value based on information below:
		/// - value is tested against ~/: if test succeed, all ~/ sunstrings are
		/// replaced with CustomUrl property value. Otherwise CustomUrl value is prepended to
		/// the value.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		/// <param name="baseUrl"></param>
		/// <returns></returns>
		object TransformRelativeValue(string name, object value, string baseUrl);

		/// <summary>
		/// Gets Custom Type property TreeMenuNodeAttribute attribute value if it has
		/// been defined.
		/// </summary>
		string NodeNameAttribute { get; }
	}
}
