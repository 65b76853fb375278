namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;
	using System.Collections;

	/// <summary>
	/// Defines interface for collection of menu link node template sets.
	/// </summary>
	public interface IMenuLinkTemplateSets: IDictionary
	{
		/// <summary>
		/// Gets or sets template set.
		/// </summary>
		IMenuLinkTemplateSet this[string name] { get; set; }

		/// <summary>
		/// Gets node template.
		/// </summary>
		/// <param name="customType"></param>
		/// <param name="kind"></param>
		/// <param name="type"></param>
		/// <param name="state"></param>
		/// <returns></returns>
		ITemplate GetNodeTemplate(string customType, MenuLink.NodeKind kind, MenuLink.NodeType type, MenuLink.NodeState state);
	}
}
