namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	/// <summary>
	/// Represents a simple smart link structure node.
	/// </summary>
	public interface ISimpleSmartLink: ISmartLink
	{
		/// <summary>
		/// Gets node HRef as passed to the node constructor.
		/// </summary>
		string HRef { get; }

		/// <summary>
		/// Gets or sets a value specifying whether node is to be selected by default.
		/// </summary>
		bool Default { get; set; }

		/// <summary>
		/// Gets or sets a value specifying whether node is to disabled.
		/// </summary>
		bool Disabled { get; set; }

		/// <summary>
		/// Asks the node to load its data. A hierarchical node with no children can use this to get
		/// its children filled in.
		/// </summary>
		void Demand();
	}
}
