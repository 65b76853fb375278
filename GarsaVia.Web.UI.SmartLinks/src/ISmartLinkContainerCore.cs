namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

	/// <summary>
	/// Implementation side of a container. It adds the hook that receives events bubbled up from
	/// child controls.
	/// </summary>
	public interface ISmartLinkContainerCore : ICore, ISmartLinkContainer
	{
		/// <summary>
		/// Called when an event has been bubbled up through the child controls tree.
		/// </summary>
		/// <param name="source"></param>
		/// <param name="e"></param>
		/// <returns></returns>
		bool OnBubbleEvent(object source, EventArgs e);
	}
}
