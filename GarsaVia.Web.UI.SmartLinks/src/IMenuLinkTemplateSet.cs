namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Web.UI;
	using System.Drawing;
	using System.Collections;

	/// <summary>
	/// Defines interface for menu node template set.
	/// </summary>
	public interface IMenuLinkTemplateSet: IEnumerable
	{
		/// <summary>
		/// Gets or sets type of set.
		/// </summary>
		TemplateSetType Type { get; set; }

		/// <summary>
		/// Gets or sets popup offset delegate.
		/// </summary>
		GetSizeDelegate PopupOffset { get; set; }

		/// <summary>
		/// Gets or sets child popup offset delegate.
		/// </summary>
		GetSizeDelegate ChildPopupOffset { get; set; }

		/// <summary>
		/// Gets or set content container size calculation delegate.
		/// </summary>
		GetSizeDelegate CalcSizeOffset { get; set; }

		/// <summary>
		/// Gets or sets popup size offset.
		/// </summary>
		Size PopupSizeOffset { get; set; }

		/// <summary>
		/// Gets or sets node width calculation delegate.
		/// </summary>
		GetIntegerDelegate CalcNodeWidth { get; set; }

		/// <summary>
		/// Gets or sets node height calculation delegate.
		/// </summary>
		GetIntegerDelegate CalcNodeHeight { get; set; }

		/// <summary>
		/// Gets or sets popup container size offset.
		/// </summary>
		Size PopupContainerSizeOffset { get; set; }

		/// <summary>
		/// Gets or sets popup container offset.
		/// </summary>
		Size PopupContainerOffset { get; set; }

		/// <summary>
		/// Gets or sets popup container template.
		/// </summary>
		ITemplate PopupContainer { get; set; }

		/// <summary>
		/// Gets or sets leaf node normal state template.
		/// </summary>
		ITemplate LeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets leaf node active state template.
		/// </summary>
		ITemplate LeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets leaf node selected state template.
		/// </summary>
		ITemplate LeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets leaf node active and selected state template.
		/// </summary>
		ITemplate LeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets branch node normal state template.
		/// </summary>
		ITemplate BranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets branch node active state template.
		/// </summary>
		ITemplate BranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets branch node selected state template.
		/// </summary>
		ITemplate BranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets branch node active and selected state template.
		/// </summary>
		ITemplate BranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets top level leaf node normal state template.
		/// </summary>
		ITemplate TopLevelLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets top level leaf node active state template.
		/// </summary>
		ITemplate TopLevelLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets top level leaf node selected state template.
		/// </summary>
		ITemplate TopLevelLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets top level leaf node active and selected state template.
		/// </summary>
		ITemplate TopLevelLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets top level branch node normal state template.
		/// </summary>
		ITemplate TopLevelBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets top level branch node active state template.
		/// </summary>
		ITemplate TopLevelBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets top level branch node selected state template.
		/// </summary>
		ITemplate TopLevelBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets top level branch node active and selected state template.
		/// </summary>
		ITemplate TopLevelBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets single leaf node normal state template.
		/// </summary>
		ITemplate SingleLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets single leaf node active state template.
		/// </summary>
		ITemplate SingleLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets single leaf node selected state template.
		/// </summary>
		ITemplate SingleLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets single leaf node active andelected state template.
		/// </summary>
		ITemplate SingleLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets single branch node normal state template.
		/// </summary>
		ITemplate SingleBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets single branch node active state template.
		/// </summary>
		ITemplate SingleBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets single branch node selected state template.
		/// </summary>
		ITemplate SingleBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets single branch node active and selected state template.
		/// </summary>
		ITemplate SingleBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets single top level leaf node normal state template.
		/// </summary>
		ITemplate SingleTopLevelLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets single top level leaf node active state template.
		/// </summary>
		ITemplate SingleTopLevelLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets single top level leaf node selected state template.
		/// </summary>
		ITemplate SingleTopLevelLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets single top level leaf node active and selected state template.
		/// </summary>
		ITemplate SingleTopLevelLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets single top level branch node normal state template.
		/// </summary>
		ITemplate SingleTopLevelBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets single top level branch node active state template.
		/// </summary>
		ITemplate SingleTopLevelBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets single top level branch node selected state template.
		/// </summary>
		ITemplate SingleTopLevelBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets single top level branch node active and selected state template.
		/// </summary>
		ITemplate SingleTopLevelBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets head leaf node normal state template.
		/// </summary>
		ITemplate HeadLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets head leaf node active state template.
		/// </summary>
		ITemplate HeadLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets head leaf node selected state template.
		/// </summary>
		ITemplate HeadLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets head leaf node active and selected state template.
		/// </summary>
		ITemplate HeadLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets head branch node normal state template.
		/// </summary>
		ITemplate HeadBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets head branch node active state template.
		/// </summary>
		ITemplate HeadBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets head branch node selected state template.
		/// </summary>
		ITemplate HeadBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets head branch node active and selected state template.
		/// </summary>
		ITemplate HeadBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets head top level leaf node normal state template.
		/// </summary>
		ITemplate HeadTopLevelLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets head top level leaf node active state template.
		/// </summary>
		ITemplate HeadTopLevelLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets head top level leaf node selected state template.
		/// </summary>
		ITemplate HeadTopLevelLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets head top level leaf node active and selected state template.
		/// </summary>
		ITemplate HeadTopLevelLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets head top level branch node normal state template.
		/// </summary>
		ITemplate HeadTopLevelBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets head top level branch node active state template.
		/// </summary>
		ITemplate HeadTopLevelBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets head top level branch node selected state template.
		/// </summary>
		ITemplate HeadTopLevelBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets head top level branch node active and selected state template.
		/// </summary>
		ITemplate HeadTopLevelBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node normal state template.
		/// </summary>
		ITemplate TailLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node active state template.
		/// </summary>
		ITemplate TailLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node selected state template.
		/// </summary>
		ITemplate TailLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node active and selected state template.
		/// </summary>
		ITemplate TailLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets tail branch node normal state template.
		/// </summary>
		ITemplate TailBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets tail branch node active state template.
		/// </summary>
		ITemplate TailBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets tail branch node selected state template.
		/// </summary>
		ITemplate TailBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets tail branch node active and selected state template.
		/// </summary>
		ITemplate TailBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets tail top level leaf node normal state template.
		/// </summary>
		ITemplate TailTopLevelLeafNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets tail top level leaf node active state template.
		/// </summary>
		ITemplate TailTopLevelLeafNodeActive { get; set; }

		/// <summary>
		/// Gets or sets tail top level leaf node selected state template.
		/// </summary>
		ITemplate TailTopLevelLeafNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets tail top level leaf node active and selected state template.
		/// </summary>
		ITemplate TailTopLevelLeafNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets tail top level branch node normal state template.
		/// </summary>
		ITemplate TailTopLevelBranchNodeNormal { get; set; }

		/// <summary>
		/// Gets or sets tail top level branch node active state template.
		/// </summary>
		ITemplate TailTopLevelBranchNodeActive { get; set; }

		/// <summary>
		/// Gets or sets tail top level branch node selected state template.
		/// </summary>
		ITemplate TailTopLevelBranchNodeSelected { get; set; }

		/// <summary>
		/// Gets or sets tail top level branch node active and selected state template.
		/// </summary>
		ITemplate TailTopLevelBranchNodeActiveSelected { get; set; }

		/// <summary>
		/// Gets or sets leaf node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate LeafNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets leaf node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate LeafNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets branch node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate BranchNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets branch node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate BranchNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate TailLeafNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets tail leaf node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate TailLeafNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets tail branch node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate TailBranchNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets tail branch node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate TailBranchNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets head leaf node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate HeadLeafNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets head leaf node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate HeadLeafNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets head branch node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate HeadBranchNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets head branch node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate HeadBranchNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets single leaf node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate SingleLeafNodeNormalNOSCRIPT { get; set; }
		
		/// <summary>
		/// Gets or sets single leaf node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate SingleLeafNodeSelectedNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets single branch node normal state template (NOSCRIPT version).
		/// </summary>
		ITemplate SingleBranchNodeNormalNOSCRIPT { get; set; }

		/// <summary>
		/// Gets or sets single branch node selected state template (NOSCRIPT version).
		/// </summary>
		ITemplate SingleBranchNodeSelectedNOSCRIPT { get; set; }
	}
}
