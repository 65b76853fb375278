namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Drawing;
	using System.Web.UI;

	/// <summary>
	/// Summary description for ITreeLink.
	/// </summary>
	public interface ITreeLink: IDHTMLHierarchicalLink
	{
		/// <summary>
		/// Gets or sets template extensions.
		/// </summary>
		string TemplateExtensions { get; set; }

		/// <summary>
		/// Gets or sets expanded field name.
		/// </summary>
		string ExpandedField { get; set; }

		/// <summary>
		/// Gets or sets monoexpandable behavior.
		/// </summary>
		bool MonoExpandable { get; set; }

		/// <summary>
		/// Fize of clipping rectangle for the node container tag.
		/// </summary>
		Size AbsoluteSize { get; set; }

		/// <summary>
		/// Gets or sets name of validation function.
		/// </summary>
		string OnInteractive { get; set; }
	}
}
