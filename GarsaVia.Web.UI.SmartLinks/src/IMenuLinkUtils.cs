namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;

	/// <summary>
	/// Defines methods used internally by the MenuLink control.
	/// </summary>
	public interface IMenuLinkUtils
	{
		/// <summary>
		/// Gets node width offset.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		int GetNodeWidthOffset(IMenuLinkNode node);

		/// <summary>
		/// Gets node height offset.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		int GetNodeHeightOffset(IMenuLinkNode node);
	}
}
