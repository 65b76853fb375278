/*
 * Renders a hierarchical menu as an ASP.NET control. It either emits client-side script that
 * builds the menu in the browser, or writes plain HTML for the top level only (the NOSCRIPT path).
 * Each node descriptor in NodesDesc is tagged with a position kind (Single, Head, Default, Tail)
 * and a type (Leaf, Branch or their TopLevel forms). It is then linked to shared template and
 * template-set descriptors, which are found by reference and reused across nodes. Before either
 * output is written, node sizes are resolved top-down: per-node autosize delegates run first, then
 * layout managers equalise sibling widths or heights. The control's own template properties
 * forward to templateSetImpl, which makes the control itself the "Default" entry of Templates.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Data;
	using System.Drawing;
	using System.Drawing.Design;
	using System.IO;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.Design;
	using System.Security.Permissions;

	/// <summary>
	/// ParseChildren(true) with PersistChildren(false) makes nested markup bind to properties, such
	/// as the template properties below, rather than becoming child controls. ToolboxData supplies
	/// the field-mapping attributes a dropped control starts with.
	/// </summary>
	[
        Designer("GarsaVia.Web.UI.SmartLinks.Design.MenuLinkDesigner, garsavia.web.ui.smartlinks.design"),
		ToolboxData("<{0}:MenuLink DataKeyField=\"id\" StaticUrlField=\"StaticUrl\" BaseUrlField=\"BaseUrl\" TargetField=\"Target\" runat=server></{0}:MenuLink>"),
		ToolboxBitmap(typeof(MenuLink)),
		ParseChildren(true),
		PersistChildren(false),
		DefaultEvent("ServerClick"),
		TemplateType(typeof(IMenuLink))
	]
	public class MenuLink : DHTMLHierarchicalLink, IMenuLink, IMenuLinkTemplateSet, IMenuLinkUtils
	{
		/// <summary>
		/// Hidden from the property grid and defaulting to false, matching the default
		/// InitializedDesignTimePropertyBag registers. Like every core-backed property here, the
		/// value sits in the core's value store under the property's own name, and the getter casts
		/// whatever that store returns.
		/// </summary>
		[DefaultValue(false), Category("Behavior"), Browsable(false)]
		public override bool EnableRootNode
		{
			get { return (bool)GetCoreValue("EnableRootNode"); }
			set { SetCoreValue("EnableRootNode", value); }
		}

		/// <summary>
		/// Left empty, so the base step adds nothing to the root descriptor; the root's kind and
		/// type are fixed in RootNodeDesc instead.
		/// </summary>
		protected override void BuildRootNodeDesc(DHTMLHierarchicalLink.NodeDesc desc)
		{
		}

		/// <summary>
		/// Sizes have to be fixed before the client scripts are built, because Width and Height are
		/// sent as client data. The last descriptor is the root.
		/// </summary>
		protected override void OnPreBuildClientSideScripts()
		{
			// The cast needs every descriptor to be this class's NodeDesc, which CreateNodeDesc
			// and CreateRootNodeDesc both produce.
			UpdateNodesSize((NodeDesc)NodesDesc[NodesDesc.Count - 1]);
		}

		/// <summary>
		/// Returns fourteen positional constructor arguments for the client menu object: six
		/// handler strings, the quoted dummy image url, the child instance expression, the default
		/// template set slot, the event model number, the postback flag, the postback call, the
		/// inline position style and the overlapping mode. The order has to match what the client
		/// constructor reads.
		/// </summary>
		protected override string[] BuildCreateParams(string childsInstance)
		{
			// The url of the file p.gif in SmartLinksFolder is resolved relative to the control,
			// so it works from any page depth.
			string dummyImageUrl = SmartLinkCore.Control.ResolveUrl(SmartLinksFolder + "p.gif");
			// In cookieless sessions the session ID is removed from the resolved URL.
			if (Context.Session != null && Context.Session.IsCookieless)
				dummyImageUrl = SmartLinkUtils.CleanUrlFromSessionID(dummyImageUrl);
			// Empty handlers become the literal null. Any other handler is wrapped in double
			// quotes without escaping, so a handler containing a quote would break the script.
			string onShowPopup = (OnShowPopup == null) ||
				(OnShowPopup == String.Empty) ? "null" : "\"" + OnShowPopup + "\"";
			// Same null-or-empty rule as onShowPopup: only a non-empty handler becomes a quoted
			// string argument.
			string onHidePopup = (OnHidePopup == null) ||
				(OnHidePopup == String.Empty) ? "null" : "\"" + OnHidePopup + "\"";
			string onClick = (OnClick == null) ||
				(OnClick == String.Empty) ? "null" : "\"" + OnClick + "\"";
			string onRightClick = (OnRightClick == null) ||
				(OnRightClick == String.Empty) ? "null" : "\"" + OnRightClick + "\"";
			string onMouseOver = (OnMouseOver == null) ||
				(OnMouseOver == String.Empty) ? "null" : "\"" + OnMouseOver + "\"";
			string onMouseOut = (OnMouseOut == null) ||
				(OnMouseOut == String.Empty) ? "null" : "\"" + OnMouseOut + "\"";

			// Origin's style is used only when Origin is a WebControl. Any other Origin, including
			// null, falls back to this control's own style.
			CssStyleCollection style = ((Origin as WebControl) ?? this).Style;

			// The seventh argument comes from the root node's DummyImageUrl value, with the
			// resolved url passed as the fallback argument, and is single-quoted after
			// ScriptString. The twelfth is a postback call whose event argument is the literal
			// "<%@%>" with double quotes escaped, and it is empty unless the event model is
			// Server. The thirteenth is a style string only when Z-INDEX is set. Example: Z-INDEX
			// 5, TOP 10px, LEFT 20px gives "style='position: absolute; z-index: 5; top: 10px;
			// left: 20px'".
			return new string[] {
									onShowPopup,
									onHidePopup,
									onClick,
									onRightClick,
									onMouseOver,
									onMouseOut,
									"'" + SmartLinkUtils.ScriptString(Convert.ToString(RootNode.GetValue("DummyImageUrl", dummyImageUrl, true))) + "'",
									childsInstance,
									defaultTemplateSet == null ? "null" : defaultTemplateSet.InstanceSlot.ToString(),
									((int)EventModel).ToString(),
									EnablePostBack ? "1" : "0",
									EventModel == EventModel.Server ? "\"" + Page.GetPostBackClientEvent(this, "<%@%>").Replace("\"", "\\\"") + "\"" : "\"\"",
									style["Z-INDEX"] == null ? "\"\"" : "\"style='position: absolute; z-index: " + style["Z-INDEX"] + "; top: " + style["TOP"] +
										"; left: " + style["LEFT"] + "'\"",
									((int)OverlappingMode).ToString()
								};
		}

		/// <summary>
		/// Wraps every non-root node in this class's NodeDesc, so later casts to NodeDesc succeed.
		/// A null parent passes through the cast unchanged.
		/// </summary>
		protected override DHTMLHierarchicalLink.NodeDesc CreateNodeDesc(DHTMLHierarchicalLink.NodeDesc parent, IHierarchicalLinkNode node)
		{
			return new NodeDesc((NodeDesc)parent, node);
		}

		/// <summary>
		/// The base defaults are registered first, then this control's own design-time defaults are
		/// layered on top.
		/// </summary>
		protected override void InitializedDesignTimePropertyBag(PropertyBag bag)
		{
			base.InitializedDesignTimePropertyBag(bag);
			
			SetDefaultDesignTimeValue("OverlappingMode", OverlappingMode.Default);
			SetDefaultDesignTimeValue("PopupAlign", Align.Inherited);
			SetDefaultDesignTimeValue("PopupVAlign", VAlign.Inherited);
			SetDefaultDesignTimeValue("EnableNOSCRIPT", false);
			SetDefaultDesignTimeValue("EnableRootNode", false);
		}

		/// <summary>
		/// Sent to the client as the last argument of BuildCreateParams, as its integer value.
		/// </summary>
		[
			Category("Client Side"),
			DefaultValue(OverlappingMode.Default)
		] 
		public OverlappingMode OverlappingMode
		{
			get { return (OverlappingMode)GetCoreValue("OverlappingMode"); }
			set { SetCoreValue("OverlappingMode", value); }
		}

		/// <summary>
		/// Holds client-side script text. A null or empty value is sent as the script literal null,
		/// and any other value goes out as a double-quoted string.
		/// </summary>
		[Category("Client Side")]
		public string OnShowPopup
		{
			get { return (string)GetCoreValue("OnShowPopup"); }
			set { SetCoreValue("OnShowPopup", value); }
		}
		
		[Category("Client Side")]
		public string OnHidePopup
		{
			get { return (string)GetCoreValue("OnHidePopup"); }
			set { SetCoreValue("OnHidePopup", value); }
		}

		/// <summary>
		/// Inherited is the design-time default set in InitializedDesignTimePropertyBag, and
		/// PopupAlign below follows the same pattern.
		/// </summary>
		public VAlign PopupVAlign
		{
			get { return (VAlign)GetCoreValue("PopupVAlign"); }
			set { SetCoreValue("PopupVAlign", value); }
		}
		
		public Align PopupAlign
		{
			get { return (Align)GetCoreValue("PopupAlign"); }
			set { SetCoreValue("PopupAlign", value); }
		}

		[Category("Field Mappings")]
		public string PopupVAlignField
		{
			get { return (string)GetCoreValue("PopupVAlignField"); }
			set { SetCoreValue("PopupVAlignField", value); }
		}

		[Category("Field Mappings")]
		public string PopupAlignField
		{
			get { return (string)GetCoreValue("PopupAlignField"); }
			set { SetCoreValue("PopupAlignField", value); }
		}

		[Category("Field Mappings")]
		public string LayoutManagerField
		{
			get { return (string)GetCoreValue("LayoutManagerField"); }
			set { SetCoreValue("LayoutManagerField", value); }
		}

		/// <summary>
		/// The top-level manager used by UpdateNodesSize. OnInit fills it with a
		/// DefaultLayoutManager when it is unset. RenderNOSCRIPT writes its table through
		/// RootNode.LayoutManager instead, which is reached through the root node.
		/// </summary>
		public ILayoutManager LayoutManager
		{
			get { return (ILayoutManager)GetCoreValue("LayoutManager"); }
			set { SetCoreValue("LayoutManager", value); }
		}

		[Category("Field Mappings")]
		public string WidthField
		{
			get { return (string)GetCoreValue("WidthField"); }
			set { SetCoreValue("WidthField", value); }
		}

		[Category("Field Mappings")]
		public string HeightField
		{
			get { return (string)GetCoreValue("HeightField"); }
			set { SetCoreValue("HeightField", value); }
		}

		/// <summary>
		/// Backing store for all of the control's own template properties, offsets and size
		/// delegates. Because the constructor registers this control as "Default" in templateSets,
		/// lookups for a null or empty custom type land on these values.
		/// </summary>
		private MenuLinkTemplatesSetImpl templateSetImpl = new MenuLinkTemplatesSetImpl();
		/// <summary>
		/// The collection of named template sets exposed through Templates and indexed by custom
		/// type in the descriptor builders.
		/// </summary>
		private MenuLinkTemplateSets templateSets = new MenuLinkTemplateSets();

		public MenuLink()
		{
            // The control is its own "Default" template set, so its template properties form the
            // fallback set.
            Templates["Default"] = this;
		}

		/// <summary>
		/// Enumerating the control as a template set walks templateSetImpl, just as the forwarded
		/// properties read from it.
		/// </summary>
		IEnumerator IEnumerable.GetEnumerator()
		{
			return templateSetImpl.GetEnumerator();
		}

		/// <summary>
		/// Read in TemplateSetDesc.Render as the position offset of the popup container, but only
		/// when a popup container template exists.
		/// </summary>
		public Size PopupContainerOffset
		{
			get { return templateSetImpl.PopupContainerOffset; }
			set { templateSetImpl.PopupContainerOffset = value; }
		}

		/// <summary>
		/// Sent as the last two arguments of an eleven-argument template set constructor, so it
		/// matters only for sets with a popup container.
		/// </summary>
		public Size PopupContainerSizeOffset
		{
			get { return templateSetImpl.PopupContainerSizeOffset; }
			set { templateSetImpl.PopupContainerSizeOffset = value; }
		}

		/// <summary>
		/// Read by UpdateNodesSize for each popup, and passed as the size offset of the popup
		/// container template descriptor.
		/// </summary>
		public Size PopupSizeOffset
		{
			get { return templateSetImpl.PopupSizeOffset; }
			set { templateSetImpl.PopupSizeOffset = value; }
		}

		/// <summary>
		/// When a node's set has type Link, CompleteDescriptor adds HRef, and a non-empty Target,
		/// to that node's client data.
		/// </summary>
		public TemplateSetType Type
		{
			get { return templateSetImpl.Type; }
			set { templateSetImpl.Type = value; }
		}

		/// <summary>
		/// Called with a node type and kind in TemplateSetDesc.Render without a null check; the
		/// result becomes the third and fourth constructor arguments.
		/// </summary>
		public GetSizeDelegate PopupOffset
		{
			get { return templateSetImpl.PopupOffset; }
			set { templateSetImpl.PopupOffset = value; }
		}

		/// <summary>
		/// Called with the stored type and kind in TemplateSetDesc.Render; the result becomes the
		/// fifth and sixth constructor arguments.
		/// </summary>
		public GetSizeDelegate ChildPopupOffset
		{
			get { return templateSetImpl.ChildPopupOffset; }
			set { templateSetImpl.ChildPopupOffset = value; }
		}

		/// <summary>
		/// Called by BuildTemplateDesc and by GetNodeWidthOffset and GetNodeHeightOffset with a
		/// type and kind. Its Width and Height are subtracted from a node's size to give the inner
		/// size a template sees.
		/// </summary>
		public GetSizeDelegate CalcSizeOffset
		{
			get { return templateSetImpl.CalcSizeOffset; }
			set { templateSetImpl.CalcSizeOffset = value; }
		}

		/// <summary>
		/// Called by UpdateAutosize only when a node's Width is -1. If it is null, such nodes keep
		/// -1 until a layout manager raises them.
		/// </summary>
		public GetIntegerDelegate CalcNodeWidth
		{
			get { return templateSetImpl.CalcNodeWidth; }
			set { templateSetImpl.CalcNodeWidth = value; }
		}

		/// <summary>
		/// Called by UpdateAutosize only when a node's Height is -1, under the same null rule as
		/// CalcNodeWidth.
		/// </summary>
		public GetIntegerDelegate CalcNodeHeight
		{
			get { return templateSetImpl.CalcNodeHeight; }
			set { templateSetImpl.CalcNodeHeight = value; }
		}

		/// <summary>
		/// When this is null, BuildPopupContainerTemplateDesc returns null and the template set is
		/// rendered with six arguments instead of eleven.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty),
			TemplateContainer(typeof(INodeTemplateContainer)),
            Browsable(false)
		]
		public ITemplate PopupContainer
		{
			get { return templateSetImpl.PopupContainer; }
			set { templateSetImpl.PopupContainer = value; }
		}

		/// <summary>
		/// First of the scripted node templates, which all forward to templateSetImpl and are
		/// hidden from the grid. One is chosen through Templates.GetNodeTemplate from a custom
		/// type, kind, type and state, and BuildTemplateSetDesc asks for a Normal and Active pair
		/// or a Selected and ActiveSelected pair.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeNormal
		{
			get { return templateSetImpl.LeafNodeNormal; }
			set { templateSetImpl.LeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeActive
		{
			get { return templateSetImpl.LeafNodeActive; }
			set { templateSetImpl.LeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeSelected
		{
			get { return templateSetImpl.LeafNodeSelected; }
			set { templateSetImpl.LeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeActiveSelected
		{
			get { return templateSetImpl.LeafNodeActiveSelected; }
			set { templateSetImpl.LeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeNormal
		{
			get { return templateSetImpl.BranchNodeNormal; }
			set { templateSetImpl.BranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeActive
		{
			get { return templateSetImpl.BranchNodeActive; }
			set { templateSetImpl.BranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeSelected
		{
			get { return templateSetImpl.BranchNodeSelected; }
			set { templateSetImpl.BranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeActiveSelected
		{
			get { return templateSetImpl.BranchNodeActiveSelected; }
			set { templateSetImpl.BranchNodeActiveSelected = value; }
		}

		/// <summary>
		/// TopLevel templates serve nodes that CompleteDescriptor types as TopLevelLeaf or
		/// TopLevelBranch, which are the direct children of VirtualRoot.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelLeafNodeNormal
		{
			get { return templateSetImpl.TopLevelLeafNodeNormal; }
			set { templateSetImpl.TopLevelLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelLeafNodeActive
		{
			get { return templateSetImpl.TopLevelLeafNodeActive; }
			set { templateSetImpl.TopLevelLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelLeafNodeSelected
		{
			get { return templateSetImpl.TopLevelLeafNodeSelected; }
			set { templateSetImpl.TopLevelLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelLeafNodeActiveSelected
		{
			get { return templateSetImpl.TopLevelLeafNodeActiveSelected; }
			set { templateSetImpl.TopLevelLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelBranchNodeNormal
		{
			get { return templateSetImpl.TopLevelBranchNodeNormal; }
			set { templateSetImpl.TopLevelBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelBranchNodeActive
		{
			get { return templateSetImpl.TopLevelBranchNodeActive; }
			set { templateSetImpl.TopLevelBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelBranchNodeSelected
		{
			get { return templateSetImpl.TopLevelBranchNodeSelected; }
			set { templateSetImpl.TopLevelBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TopLevelBranchNodeActiveSelected
		{
			get { return templateSetImpl.TopLevelBranchNodeActiveSelected; }
			set { templateSetImpl.TopLevelBranchNodeActiveSelected = value; }
		}

		/// <summary>
		/// Single variants exist for the kind that CompleteChildDescriptors gives to a child with
		/// no siblings.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeNormal
		{
			get { return templateSetImpl.SingleLeafNodeNormal; }
			set { templateSetImpl.SingleLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeActive
		{
			get { return templateSetImpl.SingleLeafNodeActive; }
			set { templateSetImpl.SingleLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeSelected
		{
			get { return templateSetImpl.SingleLeafNodeSelected; }
			set { templateSetImpl.SingleLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeActiveSelected
		{
			get { return templateSetImpl.SingleLeafNodeActiveSelected; }
			set { templateSetImpl.SingleLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeNormal
		{
			get { return templateSetImpl.SingleBranchNodeNormal; }
			set { templateSetImpl.SingleBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeActive
		{
			get { return templateSetImpl.SingleBranchNodeActive; }
			set { templateSetImpl.SingleBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeSelected
		{
			get { return templateSetImpl.SingleBranchNodeSelected; }
			set { templateSetImpl.SingleBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeActiveSelected
		{
			get { return templateSetImpl.SingleBranchNodeActiveSelected; }
			set { templateSetImpl.SingleBranchNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelLeafNodeNormal
		{
			get { return templateSetImpl.SingleTopLevelLeafNodeNormal; }
			set { templateSetImpl.SingleTopLevelLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelLeafNodeActive
		{
			get { return templateSetImpl.SingleTopLevelLeafNodeActive; }
			set { templateSetImpl.SingleTopLevelLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelLeafNodeSelected
		{
			get { return templateSetImpl.SingleTopLevelLeafNodeSelected; }
			set { templateSetImpl.SingleTopLevelLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelLeafNodeActiveSelected
		{
			get { return templateSetImpl.SingleTopLevelLeafNodeActiveSelected; }
			set { templateSetImpl.SingleTopLevelLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelBranchNodeNormal
		{
			get { return templateSetImpl.SingleTopLevelBranchNodeNormal; }
			set { templateSetImpl.SingleTopLevelBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelBranchNodeActive
		{
			get { return templateSetImpl.SingleTopLevelBranchNodeActive; }
			set { templateSetImpl.SingleTopLevelBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelBranchNodeSelected
		{
			get { return templateSetImpl.SingleTopLevelBranchNodeSelected; }
			set { templateSetImpl.SingleTopLevelBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleTopLevelBranchNodeActiveSelected
		{
			get { return templateSetImpl.SingleTopLevelBranchNodeActiveSelected; }
			set { templateSetImpl.SingleTopLevelBranchNodeActiveSelected = value; }
		}

		/// <summary>
		/// Head variants exist for the kind that CompleteChildDescriptors gives to the first of two
		/// or more siblings.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeNormal
		{
			get { return templateSetImpl.HeadLeafNodeNormal; }
			set { templateSetImpl.HeadLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeActive
		{
			get { return templateSetImpl.HeadLeafNodeActive; }
			set { templateSetImpl.HeadLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeSelected
		{
			get { return templateSetImpl.HeadLeafNodeSelected; }
			set { templateSetImpl.HeadLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeActiveSelected
		{
			get { return templateSetImpl.HeadLeafNodeActiveSelected; }
			set { templateSetImpl.HeadLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeNormal
		{
			get { return templateSetImpl.HeadBranchNodeNormal; }
			set { templateSetImpl.HeadBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeActive
		{
			get { return templateSetImpl.HeadBranchNodeActive; }
			set { templateSetImpl.HeadBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeSelected
		{
			get { return templateSetImpl.HeadBranchNodeSelected; }
			set { templateSetImpl.HeadBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeActiveSelected
		{
			get { return templateSetImpl.HeadBranchNodeActiveSelected; }
			set { templateSetImpl.HeadBranchNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelLeafNodeNormal
		{
			get { return templateSetImpl.HeadTopLevelLeafNodeNormal; }
			set { templateSetImpl.HeadTopLevelLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelLeafNodeActive
		{
			get { return templateSetImpl.HeadTopLevelLeafNodeActive; }
			set { templateSetImpl.HeadTopLevelLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelLeafNodeSelected
		{
			get { return templateSetImpl.HeadTopLevelLeafNodeSelected; }
			set { templateSetImpl.HeadTopLevelLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelLeafNodeActiveSelected
		{
			get { return templateSetImpl.HeadTopLevelLeafNodeActiveSelected; }
			set { templateSetImpl.HeadTopLevelLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelBranchNodeNormal
		{
			get { return templateSetImpl.HeadTopLevelBranchNodeNormal; }
			set { templateSetImpl.HeadTopLevelBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelBranchNodeActive
		{
			get { return templateSetImpl.HeadTopLevelBranchNodeActive; }
			set { templateSetImpl.HeadTopLevelBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelBranchNodeSelected
		{
			get { return templateSetImpl.HeadTopLevelBranchNodeSelected; }
			set { templateSetImpl.HeadTopLevelBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadTopLevelBranchNodeActiveSelected
		{
			get { return templateSetImpl.HeadTopLevelBranchNodeActiveSelected; }
			set { templateSetImpl.HeadTopLevelBranchNodeActiveSelected = value; }
		}

		/// <summary>
		/// Tail variants exist for the kind that CompleteChildDescriptors gives to the last of two
		/// or more siblings.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeNormal
		{
			get { return templateSetImpl.TailLeafNodeNormal; }
			set { templateSetImpl.TailLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeActive
		{
			get { return templateSetImpl.TailLeafNodeActive; }
			set { templateSetImpl.TailLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeSelected
		{
			get { return templateSetImpl.TailLeafNodeSelected; }
			set { templateSetImpl.TailLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeActiveSelected
		{
			get { return templateSetImpl.TailLeafNodeActiveSelected; }
			set { templateSetImpl.TailLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeNormal
		{
			get { return templateSetImpl.TailBranchNodeNormal; }
			set { templateSetImpl.TailBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeActive
		{
			get { return templateSetImpl.TailBranchNodeActive; }
			set { templateSetImpl.TailBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeSelected
		{
			get { return templateSetImpl.TailBranchNodeSelected; }
			set { templateSetImpl.TailBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeActiveSelected
		{
			get { return templateSetImpl.TailBranchNodeActiveSelected; }
			set { templateSetImpl.TailBranchNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelLeafNodeNormal
		{
			get { return templateSetImpl.TailTopLevelLeafNodeNormal; }
			set { templateSetImpl.TailTopLevelLeafNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelLeafNodeActive
		{
			get { return templateSetImpl.TailTopLevelLeafNodeActive; }
			set { templateSetImpl.TailTopLevelLeafNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelLeafNodeSelected
		{
			get { return templateSetImpl.TailTopLevelLeafNodeSelected; }
			set { templateSetImpl.TailTopLevelLeafNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelLeafNodeActiveSelected
		{
			get { return templateSetImpl.TailTopLevelLeafNodeActiveSelected; }
			set { templateSetImpl.TailTopLevelLeafNodeActiveSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelBranchNodeNormal
		{
			get { return templateSetImpl.TailTopLevelBranchNodeNormal; }
			set { templateSetImpl.TailTopLevelBranchNodeNormal = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelBranchNodeActive
		{
			get { return templateSetImpl.TailTopLevelBranchNodeActive; }
			set { templateSetImpl.TailTopLevelBranchNodeActive = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelBranchNodeSelected
		{
			get { return templateSetImpl.TailTopLevelBranchNodeSelected; }
			set { templateSetImpl.TailTopLevelBranchNodeSelected = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailTopLevelBranchNodeActiveSelected
		{
			get { return templateSetImpl.TailTopLevelBranchNodeActiveSelected; }
			set { templateSetImpl.TailTopLevelBranchNodeActiveSelected = value; }
		}

		/// <summary>
		/// The NOSCRIPT templates come only in Normal and Selected states, because RenderNOSCRIPT
		/// writes static top-level items with no hover state. RenderNOSCRIPT tries kind-specific
		/// templates before these generic ones.
		/// </summary>
		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.LeafNodeNormalNOSCRIPT; }
			set { templateSetImpl.LeafNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate LeafNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.LeafNodeSelectedNOSCRIPT; }
			set { templateSetImpl.LeafNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.BranchNodeNormalNOSCRIPT; }
			set { templateSetImpl.BranchNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate BranchNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.BranchNodeSelectedNOSCRIPT; }
			set { templateSetImpl.BranchNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.TailLeafNodeNormalNOSCRIPT; }
			set { templateSetImpl.TailLeafNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailLeafNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.TailLeafNodeSelectedNOSCRIPT; }
			set { templateSetImpl.TailLeafNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.TailBranchNodeNormalNOSCRIPT; }
			set { templateSetImpl.TailBranchNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate TailBranchNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.TailBranchNodeSelectedNOSCRIPT; }
			set { templateSetImpl.TailBranchNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.HeadLeafNodeNormalNOSCRIPT; }
			set { templateSetImpl.HeadLeafNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadLeafNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.HeadLeafNodeSelectedNOSCRIPT; }
			set { templateSetImpl.HeadLeafNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.HeadBranchNodeNormalNOSCRIPT; }
			set { templateSetImpl.HeadBranchNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate HeadBranchNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.HeadBranchNodeSelectedNOSCRIPT; }
			set { templateSetImpl.HeadBranchNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.SingleLeafNodeNormalNOSCRIPT; }
			set { templateSetImpl.SingleLeafNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleLeafNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.SingleLeafNodeSelectedNOSCRIPT; }
			set { templateSetImpl.SingleLeafNodeSelectedNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeNormalNOSCRIPT
		{
			get { return templateSetImpl.SingleBranchNodeNormalNOSCRIPT; }
			set { templateSetImpl.SingleBranchNodeNormalNOSCRIPT = value; }
		}

		[
			PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(typeof(INodeTemplateContainer)),
			Browsable(false)
		]
		public ITemplate SingleBranchNodeSelectedNOSCRIPT
		{
			get { return templateSetImpl.SingleBranchNodeSelectedNOSCRIPT; }
			set { templateSetImpl.SingleBranchNodeSelectedNOSCRIPT = value; }
		}

        /// <summary>
        /// Returns the same collection that templateSets holds, so the constructor's "Default"
        /// entry and later named sets are seen by every lookup here.
        /// </summary>
        public IMenuLinkTemplateSets Templates
        {
			get { return templateSets; }
		}

		/// <summary>
		/// An as-cast, so this is null whenever Core is not an IMenuLinkCore. CreateNode passes
		/// this value to every new MenuLinkNode.
		/// </summary>
		protected IMenuLinkCore MenuLinkCore
		{
			get { return Core as IMenuLinkCore; }
		}

		/// <summary>
		/// Passed to the core as a delegate in CreateSmartLinkCore. A subclass can override it to
		/// supply a different node class for every parent.
		/// </summary>
		protected virtual IHierarchicalLinkNode CreateNode(IHierarchicalLinkNode parent)
		{
			return new MenuLinkNode(MenuLinkCore, parent);
		}

		/// <summary>
		/// The control is handed to the core twice, along with the node factory, so the core can
		/// create nodes through CreateNode.
		/// </summary>
		protected override ISmartLinkCore CreateSmartLinkCore()
		{
			return new MenuLinkCore(Context, this, this, new CreateHierarchicalLinkNodeDelegate(this.CreateNode));
		}

		/// <summary>
		/// Hides the base RootNode with the menu node type. The cast throws InvalidCastException if
		/// the base root is not an IMenuLinkNode.
		/// </summary>
		[Browsable(false)]
		public new IMenuLinkNode RootNode
		{
			get
			{
				return (IMenuLinkNode)base.RootNode;
			}
		}

		/// <summary>
		/// The container is built around the control rather than a node, so bindings in the
		/// template evaluate against MenuLinkTemplateContainer. Instantiate, DataBind and
		/// RenderControl must run in that order, or the bindings would not be resolved before
		/// rendering.
		/// </summary>
		protected void RenderStaticTemplate(HtmlTextWriter writer, ITemplate template)
		{
			if (template == null)
				return;

			MenuLinkTemplateContainer container = new MenuLinkTemplateContainer(this);
			template.InstantiateIn(container);
			container.DataBind();
			container.RenderControl(writer);
		}

		/// <summary>
		/// The node type here is only Leaf or Branch, never TopLevel*. A node with child nodes that
		/// are all hidden still counts as a leaf.
		/// </summary>
		internal void RenderStaticTemplate(HtmlTextWriter writer, IMenuLinkNode node, NodeKind kind)
		{
			// Example: children whose Visible values are false, false and true give Branch, and
			// the loop stops at the third child.
			NodeType type = NodeType.Leaf;
			IHierarchicalLinkNodes childs = node.Nodes;
			for (int i = 0; i < childs.Count; ++i)
				if (childs[i].Visible)
				{
					type = NodeType.Branch;
					break;
				}

			NodeState state;
			// Node mode selects only the selected node itself. Any other mode other than None also
			// selects ancestors of the selected node.
			if (SelectionStateMode == SelectionStateMode.None)
				state = NodeState.Normal;
			else if (SelectionStateMode == SelectionStateMode.Node)
				state = SelectedNode == node ? NodeState.Selected : NodeState.Normal;
			else
				state = SelectedNode == node || node.IsChild(SelectedNode) ? NodeState.Selected : NodeState.Normal;

			// A null template from GetNodeTemplate reaches the node overload below, which writes
			// nothing for it.
			RenderStaticTemplate(writer, node, Templates.GetNodeTemplate(node.CustomType, kind, type, state));
		}

		/// <summary>
		/// Because the container wraps the node, Width and Height inside the template come from
		/// NodeTemplateContainer as the node size minus the set's offsets.
		/// </summary>
		protected void RenderStaticTemplate(HtmlTextWriter writer, IMenuLinkNode node, ITemplate template)
		{
			if (template == null)
				return;

			NodeTemplateContainer container = new NodeTemplateContainer(node);
			template.InstantiateIn(container);
			container.DataBind();
			container.RenderControl(writer);
		}

		/// <summary>
		/// Delegates to the template control when one is set. Otherwise this needs the descriptors,
		/// throwing when they are not built yet and throwing ArgumentException for a node with no
		/// descriptor.
		/// </summary>
		int IMenuLinkUtils.GetNodeWidthOffset(IMenuLinkNode node)
		{
			// When a template control is set, the answer comes from it, which requires that
			// control to implement IMenuLinkUtils.
			if (Template != null)
				return ((IMenuLinkUtils)Template).GetNodeWidthOffset(node);
			// The width variant throws with no message, while the height variant below passes
			// UniqueID.
			if (NodesDesc == null)
				throw new InvalidOperationException();

		    // A linear scan by node reference, so each call costs one pass over NodesDesc. The
		    // offset is computed again from the descriptor's stored type and kind on every call.
		    foreach (MenuLink.NodeDesc desc in NodesDesc)
				if (desc.Node == node)
					return desc.TemplateSet.TemplateSet.CalcSizeOffset(desc.Type, desc.Kind).Width;

			throw new ArgumentException();
		}

		int IMenuLinkUtils.GetNodeHeightOffset(IMenuLinkNode node)
		{
			if (Template != null)
				return ((IMenuLinkUtils)Template).GetNodeHeightOffset(node);
			// Same rules as GetNodeWidthOffset, returning the Height part of the same offset.
			if (NodesDesc == null)
				throw new InvalidOperationException(UniqueID);

		    foreach (MenuLink.NodeDesc desc in NodesDesc)
				if (desc.Node == node)
					return desc.TemplateSet.TemplateSet.CalcSizeOffset(desc.Type, desc.Kind).Height;

			throw new ArgumentException();
		}

		protected override void OnInit(EventArgs e)
		{
			// The base initialisation runs first, so the layout default is applied only after it.
			base.OnInit(e);

			// When no layout manager is set, a horizontal top level is used.
			if (LayoutManager == null)
				LayoutManager = new DefaultLayoutManager();
		}

		/// <summary>
		/// Eight script files are checked, each base name together with its NN, OP and W3C
		/// variants. Only the two base files, SmartLinks.js and MenuLink.js, are registered as
		/// script tags.
		/// </summary>
		protected override void LinkExternalScripts()
		{
			SmartLinkContext.CheckFile("SmartLinks.js");
			SmartLinkContext.CheckFile("SmartLinksNN.js");
			SmartLinkContext.CheckFile("SmartLinksOP.js");
			SmartLinkContext.CheckFile("SmartLinksW3C.js");
			SmartLinkContext.CheckFile("MenuLink.js");
			SmartLinkContext.CheckFile("MenuLinkNN.js");
			SmartLinkContext.CheckFile("MenuLinkOP.js");
			SmartLinkContext.CheckFile("MenuLinkW3C.js");


			// Each block is keyed by its file name and loaded through ScriptLoaderUrl rather than
			// a direct path.
			SmartLinkContext.RegisterScriptBlock("SmartLinks.js", "<script language=\"javascript\" src=\"" +
				SmartLinkContext.ScriptLoaderUrl + "SmartLinks.js\"></script>");
			SmartLinkContext.RegisterScriptBlock("MenuLink.js", "<script language=\"javascript\" src=\"" +
				SmartLinkContext.ScriptLoaderUrl + "MenuLink.js\"></script>");
		}

		/// <summary>
		/// -1 marks a size to calculate. An explicit size is never overwritten, and nothing changes
		/// when the set has no calculator.
		/// </summary>
		private void UpdateAutosize(NodeDesc node)
		{
			// The casts assume the descriptor's node is an IMenuLinkNode and its set is this
			// class's TemplateSetDesc. Example: Width -1 with a calculator returning 80 becomes
			// 80, while Width 100 stays 100.
			IMenuLinkNode iNode = (IMenuLinkNode)node.Node;
			IMenuLinkTemplateSet templateSet = node.TemplateSet.TemplateSet;
			if ((iNode.Width == -1) && (templateSet.CalcNodeWidth != null))
				iNode.Width = templateSet.CalcNodeWidth(iNode, node.Type, node.Kind);
			if ((iNode.Height == -1) && (templateSet.CalcNodeHeight != null))
				iNode.Height = templateSet.CalcNodeHeight(iNode, node.Type, node.Kind);
		}

		/// <summary>
		/// Sizing runs top-down. Every child gets its automatic size first, then the layout manager
		/// equalises the siblings, then each child's popup is processed. Autosize has to run before
		/// equalising, or -1 widths and heights would reach Math.Max.
		/// </summary>
		private void UpdateNodesSize(NodeDesc node)
		{
			foreach (NodeDesc childDesc in node.Children)
				UpdateAutosize(childDesc);

			// Equalises the root's direct children. The default horizontal manager gives them the
			// same height, so heights 20 and 25 both become 25.
			LayoutManager.UpdateTopLevelSize((IMenuLinkNode)node.Node);

			// Each child is then processed as a popup, with the control's LayoutManager as the
			// parent manager whose ChildLayoutManager applies where the node has none.
			foreach (NodeDesc childDesc in node.Children)
				UpdateNodesSize(childDesc, LayoutManager);
		}

		/// <summary>
		/// plm is the parent's layout manager. A node without its own manager uses
		/// plm.ChildLayoutManager, so a horizontal top level gives vertical popups, and these nest
		/// to the same vertical manager at every deeper level.
		/// </summary>
		private void UpdateNodesSize(NodeDesc node, ILayoutManager plm)
		{
			foreach (NodeDesc childDesc in node.Children)
				UpdateAutosize(childDesc);

			// A manager set on the node itself overrides the inherited one, and it also becomes
			// the parent manager for that node's own children.
			ILayoutManager lm = ((IMenuLinkNode)node.Node).LayoutManager;
			if (lm == null)
				lm = plm.ChildLayoutManager;
			// Applies the popup size offset of the node's own template set, so equalised widths
			// can leave room for the popup container's border.
			lm.UpdatePopupSize((IMenuLinkNode)node.Node,
				node.TemplateSet.TemplateSet.PopupSizeOffset);

			foreach (NodeDesc childDesc in node.Children)
				UpdateNodesSize(childDesc, lm);
		}

		/// <summary>
		/// The root descriptor is a RootNodeDesc, which fixes its kind and type because no parent
		/// tags it.
		/// </summary>
		protected override DHTMLHierarchicalLink.NodeDesc CreateRootNodeDesc(IHierarchicalLinkNode root)
		{
			return new RootNodeDesc(root);
		}

		protected override void Render(HtmlTextWriter writer)
		{
			// The core is notified before anything is written, whichever branch follows.
			SmartLinkCore.OnControlRender(writer);

			// With a template control set, only child controls are rendered. Descriptors, script
			// and NOSCRIPT output are all skipped.
			if (Template != null)
				RenderChildren(writer);
			else
			{

				// With no descriptors there is nothing to render, not even the NOSCRIPT block.
				if (NodesDesc.Count == 0)
					return;

				// With rich DHTML, the page gets a script call that renders the menu in the
				// browser. Sizing has already happened in OnPreBuildClientSideScripts.
				if (EnableRichDHTML)
				{
					writer.Write(SmartLinkUtils.BeginScript);
					writer.Write(InstanceExpression + ".render();");
					writer.Write(SmartLinkUtils.EndScript);
					// Under the server event model, a hidden field carries the selected node's
					// QueryID under this control's UniqueID, as the control that loads the post data.
					if (EventModel == EventModel.Server && SelectedNode != null)
						writer.Write("<input type='hidden' name='" + UniqueID + "' value='" +
							SelectedNode.QueryID + "'>");
					// The NOSCRIPT block is written only on request. It lets browsers without
					// script show the static top level.
					if (EnableNOSCRIPT)
					{
						writer.Write("<NOSCRIPT>");
						RenderNOSCRIPT(writer);
						writer.Write("</NOSCRIPT>");
					}
				}
				else
				{
					// Sizes are computed here because the script path, which calls
					// OnPreBuildClientSideScripts, is skipped.
					UpdateNodesSize((NodeDesc)NodesDesc[NodesDesc.Count - 1]);
					// Without rich DHTML, the NOSCRIPT markup is written directly, as the only
					// output.
					RenderNOSCRIPT(writer);
				}
			}
		}

		protected void RenderNOSCRIPT(HtmlTextWriter writer)
		{
			// Fewer than two descriptors means only the root exists and there are no items, so not
			// even the header or footer is written.
			if (NodesDesc.Count < 2)
				return;

			// The table wrapper comes from the root node's layout manager, so a root with no
			// manager would fail here.
			RootNode.LayoutManager.WriteHeader(writer);

			// Climbs from the selected node to its top-level ancestor, because only top-level
			// items are drawn without script. It stays null when nothing is selected.
			IHierarchicalLinkNode selectedNode = SelectedNode;
			while (selectedNode != null && selectedNode.Parent != VirtualRoot)
				selectedNode = selectedNode.Parent;

			// The last descriptor in NodesDesc is the root (OnPreBuildClientSideScripts and Render
			// size from it), so the loop starts one before it and walks backwards. Only direct
			// children of VirtualRoot are rendered.
			for (int i = NodesDesc.Count - 2; i >= 0; --i)
			{
				// Because i decreases, items are written in the reverse of their order in
				// NodesDesc.
				MenuLink.NodeDesc nodeDesc = (MenuLink.NodeDesc)NodesDesc[i];
				if (nodeDesc.Node.Parent == VirtualRoot)
				{
					// The first node rendered has index Count - 2, so a separator goes before
					// every top-level item except that one.
					if (i != NodesDesc.Count - 2)
						RootNode.LayoutManager.WriteSeparator(writer);

					ITemplate template = null;
					// Templates come from the set chosen for this node by BuildTemplateSetDesc,
					// which falls back to "Default" for an empty custom type.
					IMenuLinkTemplateSet templateSet = nodeDesc.TemplateSet.TemplateSet;
					// A top-level item counts as selected when it is the top-level ancestor found
					// above, or when that ancestor is below it. With SelectionStateMode.None every
					// item uses the normal templates.
					if (selectedNode != null && SelectionStateMode != SelectionStateMode.None && 
						(nodeDesc.Node == selectedNode ||
						 selectedNode.IsChild(nodeDesc.Node)
						)
					   )
					{
						// Lookup order: a kind-specific branch template, then that kind's leaf
						// template, then the generic branch template, then the generic leaf
						// template. Branch templates are tried only for TopLevelBranch nodes.
						if (nodeDesc.Kind == NodeKind.Head)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.HeadBranchNodeSelectedNOSCRIPT;
							if (template == null)
								template = templateSet.HeadLeafNodeSelectedNOSCRIPT;
						}
						else if (nodeDesc.Kind == NodeKind.Tail)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.TailBranchNodeSelectedNOSCRIPT;
							if (template == null)
								template = templateSet.TailLeafNodeSelectedNOSCRIPT;
						}
						else if (nodeDesc.Kind == NodeKind.Single)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.SingleBranchNodeSelectedNOSCRIPT;
							if (template == null)
								template = templateSet.SingleLeafNodeSelectedNOSCRIPT;
						}
						if (template == null)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.BranchNodeSelectedNOSCRIPT;
							if (template == null)
								template = templateSet.LeafNodeSelectedNOSCRIPT;
						}
					}
					// When no selected template resolves, this falls back to the normal templates
					// in the same order, so a set with only normal NOSCRIPT templates still
					// renders selected items.
					if (template == null)
					{
						if (nodeDesc.Kind == NodeKind.Head)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.HeadBranchNodeNormalNOSCRIPT;
							if (template == null)
								template = templateSet.HeadLeafNodeNormalNOSCRIPT;
						}
						else if (nodeDesc.Kind == NodeKind.Tail)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.TailBranchNodeNormalNOSCRIPT;
							if (template == null)
								template = templateSet.TailLeafNodeNormalNOSCRIPT;
						}
						else if (nodeDesc.Kind == NodeKind.Single)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.SingleBranchNodeNormalNOSCRIPT;
							if (template == null)
								template = templateSet.SingleLeafNodeNormalNOSCRIPT;
						}
						if (template == null)
						{
							if (nodeDesc.Type == NodeType.TopLevelBranch)
								template = templateSet.BranchNodeNormalNOSCRIPT;
							if (template == null)
								template = templateSet.LeafNodeNormalNOSCRIPT;
						}
					}

					// An item with no template at any level is an error, not a silent skip. The
					// message names the custom type, or "Default" when it is null or empty.
					if (template == null)
						throw new ArgumentException("Insufficient template definition. Can't resolve NOSCRIPT " +
							(nodeDesc.Node.CustomType != null && nodeDesc.Node.CustomType != String.Empty ?
							nodeDesc.Node.CustomType : "Default") + " " +
							nodeDesc.Kind + " " + nodeDesc.Type + "item template.");
					// Each item gets its own container bound to its node, so its Width and Height
					// bindings reflect that node's size after sizing.
					NodeTemplateContainer childContainer = new NodeTemplateContainer(
						(IMenuLinkNode)nodeDesc.Node);
					template.InstantiateIn(childContainer);
					childContainer.DataBind();
					childContainer.RenderControl(writer);
				}
			}

			// The footer closes the table that WriteHeader opened, and it is written whether or
			// not any item was rendered.
			RootNode.LayoutManager.WriteFooter(writer);
		}

		/// <summary>
		/// Children are tagged by position. A lone child is Single. With several, the first is
		/// Head, the last is Tail and the rest are Default. A child with no child descriptors is
		/// treated as empty, which makes it a leaf.
		/// </summary>
		protected override void CompleteChildDescriptors(DHTMLHierarchicalLink.NodeDesc parentDesc)
		{
			if (parentDesc.Children.Count == 0)
				return;

			if (parentDesc.Children.Count == 1)
			{
				// The empty flag is true when the child has no child descriptors, which later
				// turns it into a Leaf or TopLevelLeaf.
				CompleteDescriptor((NodeDesc)parentDesc.Children[0], NodeKind.Single,
					((NodeDesc)parentDesc.Children[0]).Children.Count == 0, TemplatesDesc, TemplateSetsDesc);
				return;
			}

			CompleteDescriptor((NodeDesc)parentDesc.Children[0], NodeKind.Head,
				((NodeDesc)parentDesc.Children[0]).Children.Count == 0, TemplatesDesc, TemplateSetsDesc);
			// Example: four children are tagged Head, Default, Default and Tail. With two children
			// the loop body never runs, so they become Head and Tail.
			for (int i = 1; i < parentDesc.Children.Count - 1; ++i)
				CompleteDescriptor((NodeDesc)parentDesc.Children[i], NodeKind.Default,
					((NodeDesc)parentDesc.Children[i]).Children.Count == 0, TemplatesDesc, TemplateSetsDesc);
			CompleteDescriptor((NodeDesc)parentDesc.Children[parentDesc.Children.Count - 1], NodeKind.Tail,
				((NodeDesc)parentDesc.Children[parentDesc.Children.Count - 1]).Children.Count == 0, 
				TemplatesDesc, TemplateSetsDesc);
		}

		#region Templates descriptor building

		/// <summary>
		/// Descriptors are shared by template reference, so two states resolving to the same
		/// ITemplate reuse one client-side instance.
		/// </summary>
		private TemplateDesc BuildTemplateDesc(string customType, NodeKind kind, NodeType type, NodeState state,
			IList templatesDesc)
		{
			// The template depends on the custom type, kind, type and state, but reuse below is
			// decided by the returned reference alone.
			ITemplate template = Templates.GetNodeTemplate(customType, kind, type, state);

			// A reused descriptor keeps the set and size offset it was created with, even if a
			// later caller's custom type, kind or type would compute different ones.
			foreach (TemplateDesc desc in templatesDesc)
				if (desc.Template == template)		// YES, we want to make reference comparision.
					return desc;

			// The size offset comes from the named set, or from "Default" when customType is null
			// or empty.
			IMenuLinkTemplateSet templateSet = Templates[customType != null &&
				customType != String.Empty ? customType : "Default"];
			// The size offset is computed once, from the type and kind of the first node needing
			// this template, and rendered after the template pieces.
			TemplateDesc newDesc = new TemplateDesc(this, templateSet, template,
				templateSet.CalcSizeOffset(type, kind));
			// The new descriptor goes into the list the caller passed in, so later lookups in the
			// same list find it.
			templatesDesc.Add(newDesc);
			return newDesc;
		}

		/// <summary>
		/// Returns null when the set has no popup container template. TemplateSetDesc then renders
		/// the shorter constructor argument list.
		/// </summary>
		private TemplateDesc BuildPopupContainerTemplateDesc(string customType)
		{
			if (customType == null || customType == String.Empty)
				customType = "Default";

			// Reads the set straight from templateSets, the same collection Templates returns.
			ITemplate popupContainerTemplate = templateSets[customType].PopupContainer;
			if (popupContainerTemplate == null)
				return null;

			// Unlike BuildTemplateDesc, this searches the TemplatesDesc property rather than a
			// list passed in. A node template and a popup container that share one ITemplate would
			// share one descriptor.
			foreach (TemplateDesc desc in TemplatesDesc)
				if (desc.Template == popupContainerTemplate)		// YES, we want to make reference comparision.
					return desc;

			IMenuLinkTemplateSet templateSet = Templates[customType];
			// A popup container descriptor carries PopupSizeOffset rather than a CalcSizeOffset
			// result, and it renders through the popup container's placeholders.
			TemplateDesc newDesc = new PopupContainerTemplateDesc(this, templateSet,
				popupContainerTemplate, templateSet.PopupSizeOffset);
			TemplatesDesc.Add(newDesc);
			return newDesc;
		}

		private TemplateSetDesc BuildTemplateSetDesc(bool selected, string customType, NodeKind kind, NodeType type,
			IList templatesDesc, IList templateSetsDesc)
		{
			TemplateSetDesc newDesc;

			// With rich DHTML, a set descriptor is keyed by its normal and active template pair.
			// Without it, the key is the template set itself. Either way a reused descriptor has
			// its Usage raised.
			if (EnableRichDHTML)
			{
				// A selected node uses Selected and ActiveSelected. Any other node uses Normal and
				// Active.
				TemplateDesc normalDesc = BuildTemplateDesc(customType, kind, type,
					selected ? NodeState.Selected : NodeState.Normal, templatesDesc);
				// Both descriptors are built or reused before the set search, so the set key below
				// compares already-shared references.
				TemplateDesc activeDesc = BuildTemplateDesc(customType, kind, type,
					selected ? NodeState.ActiveSelected : NodeState.Active, templatesDesc);

				foreach (TemplateSetDesc desc in templateSetsDesc)
					if (desc.Normal == normalDesc && desc.Active == activeDesc)
					{
						// Usage counts how many nodes share this set descriptor beyond the first.
						++desc.Usage;
						return desc;
					}

				// The first node to create a set descriptor fixes its type and kind, which
				// TemplateSetDesc.Render later uses for its popup offsets.
				newDesc = new TemplateSetDesc(this, normalDesc, activeDesc, type, kind,
					BuildPopupContainerTemplateDesc(customType));
			}
			else
			{
				// Without rich DHTML, one descriptor per template set is enough, because no
				// per-state templates are sent to the client.
				IMenuLinkTemplateSet templateSet = Templates[customType != null && customType != String.Empty ?
					customType : "Default"];
				// Only this branch checks for an unresolved custom type. The DHTML branch leaves
				// that to GetNodeTemplate.
				if (templateSet == null)
					throw new ArgumentException("Insuficient template definition. Can't resolve " +
						((customType != null && customType != String.Empty ? customType : "Default")) +
						" custom type. Make sure that you have selected template required.");

				foreach (TemplateSetDesc desc in templateSetsDesc)
					if (desc.TemplateSet == templateSet)
					{
						++desc.Usage;
						return desc;
					}

				// This form stores the set directly and has no normal or active template
				// descriptors.
				newDesc = new TemplateSetDesc(this, templateSet, type, kind);
			}

			// New descriptors of either form are appended to the list the caller passed in.
			templateSetsDesc.Add(newDesc);
			return newDesc;
		}

		private void CompleteDescriptor(NodeDesc desc, NodeKind kind, bool empty, IList templatesDesc,
			IList templateSetsDesc)
		{
			IHierarchicalLinkNode node = desc.Node;

			bool selected = false;
			if (SelectionStateMode != SelectionStateMode.None && SelectedNode != null)
			{
				// Path selects the selected node and all of its ancestors, walking up Parent
				// links. TopLevel selects only a top-level ancestor or the node itself. Any other
				// mode selects the exact node only.
				if (SelectionStateMode == SelectionStateMode.Path)
				{
					// Example: with SelectedNode C, whose parent is B, whose parent is A, the walk
					// from C reaches A, so A is selected. For a sibling D the walk runs out at
					// null, so D is not.
					IHierarchicalLinkNode pNode = SelectedNode;
					while (pNode != null && pNode != node)
						pNode = pNode.Parent;
					selected = pNode != null;
				}
				else if (SelectionStateMode == SelectionStateMode.TopLevel)
					selected = node.Parent == VirtualRoot &&
						(SelectedNode == node ||
						node.IsChild(SelectedNode));
				else
                    selected = node == SelectedNode;
			}

			// TopLevel* types are used only for direct children of VirtualRoot. The empty flag
			// decides Leaf or Branch.
			NodeType type = empty ? node.Parent == VirtualRoot ? NodeType.TopLevelLeaf : NodeType.Leaf :
				node.Parent == VirtualRoot ? NodeType.TopLevelBranch : NodeType.Branch;

			// The set descriptor is built before Kind and Type are stored, and
			// BuildTemplateSetDesc receives them as arguments rather than reading them from the
			// descriptor.
			desc.TemplateSet = BuildTemplateSetDesc(selected, node.CustomType, kind, type,
				templatesDesc, templateSetsDesc);

			desc.Kind = kind;
			desc.Type = type;

			// HRef is sent only for link sets, and Target only when it is non-empty. Width and
			// Height are always sent, and QueryID only under the server event model.
			// ClientSideDataItems are added last, skipping entries already present.
			if (desc.TemplateSet.TemplateSet.Type == TemplateSetType.Link)
			{
				desc.ClientSideData.Add("HRef");
				if (node.Target != null && node.Target != String.Empty)
					desc.ClientSideData.Add("Target");
			}
			desc.ClientSideData.Add("Width");
			desc.ClientSideData.Add("Height");
			if (EventModel == GarsaVia.Web.UI.SmartLinks.EventModel.Server)
				desc.ClientSideData.Add("QueryID");

			// Contains keeps each name once, so an item already added above is not sent twice.
			foreach (string csdi in ClientSideDataItems)
				if (!desc.ClientSideData.Contains(csdi))
					desc.ClientSideData.Add(csdi);
		}

		#endregion

		#region Nested types

		/// <summary>
		/// Inherited is 0 and is never sent. Right (1) and Left (2) go to the client as the integer
		/// value of "pa".
		/// </summary>
		public enum Align {
			Inherited = 0,
			Right,
			Left
		};

		/// <summary>
		/// Inherited is 0 and is never sent. Bottom (1) and Top (2) go to the client as the integer
		/// value of "pva".
		/// </summary>
		public enum VAlign {
			Inherited = 0,
			Bottom,
			Top
		};

		/// <summary>
		/// Chosen in CompleteDescriptor from the empty flag and whether the parent is VirtualRoot.
		/// RenderStaticTemplate uses only Leaf and Branch.
		/// </summary>
		public enum NodeType
		{
			Leaf = 0,
			Branch,
			TopLevelLeaf,
			TopLevelBranch
		};

		/// <summary>
		/// Chosen by position among siblings in CompleteChildDescriptors. The root is fixed to
		/// Default.
		/// </summary>
		public enum NodeKind
		{
			Default = 0,
			Single,
			Head,
			Tail
		};

		/// <summary>
		/// BuildTemplateSetDesc pairs Normal with Active, or Selected with ActiveSelected.
		/// RenderStaticTemplate uses only Normal and Selected.
		/// </summary>
		public enum NodeState
		{
			Normal = 0,
			Active,
			Selected,
			ActiveSelected
		};

		/// <summary>
		/// Width and Height are strings so that server containers can return numbers and scripted
		/// containers can return placeholder markers.
		/// </summary>
		public interface INodeTemplateContainer : DHTMLHierarchicalLink.INodeTemplateContainer
		{
			object Eval(string name);
		    string Width { get; }
			string Height { get; }
		}

		/// <summary>
		/// ClientSideName is sent as "lmi" by NodeDesc.OnDataBind. The two Update methods run
		/// during sizing, and the three Write methods frame the NOSCRIPT output.
		/// </summary>
		public interface ILayoutManager
		{
			string ClientSideName { get; }
			ILayoutManager ChildLayoutManager { get; }
			void UpdatePopupSize(IMenuLinkNode node, Size sizeOffset);
			void UpdateTopLevelSize(IMenuLinkNode node);
			void WriteHeader(HtmlTextWriter writer);
			void WriteSeparator(HtmlTextWriter writer);
			void WriteFooter(HtmlTextWriter writer);
		}

        /// <summary>
        /// Supplies ClientSideName storage and the shared equalising helpers. Subclasses supply the
        /// markup, sizing and child manager.
        /// </summary>
        public abstract class LayoutManagerImpl : ILayoutManager
        {
			[NonSerialized]
			private string clientSideName;

			public abstract void WriteHeader(HtmlTextWriter writer);
			public abstract void WriteSeparator(HtmlTextWriter writer);
			public abstract void WriteFooter(HtmlTextWriter writer);

			public abstract ILayoutManager ChildLayoutManager { get; }
			public abstract void UpdatePopupSize(IMenuLinkNode node, Size sizeOffset);
			public abstract void UpdateTopLevelSize(IMenuLinkNode node);

			public LayoutManagerImpl(string clientSideName)
			{
				this.clientSideName = clientSideName;
			}

			public string ClientSideName
			{
				get { return clientSideName; }
			}

			/// <summary>
			/// Sets every child to the tallest child height, or to the height passed in if that is
			/// larger. Example: heights 20, 25 and 18 with a starting value of 0 become 25 each.
			/// </summary>
			public static void MakeSameHeight(IMenuLinkNode node, int height)
			{
				foreach (IMenuLinkNode childNode in node.Nodes)
					height = Math.Max(childNode.Height, height);
				foreach (IMenuLinkNode childNode in node.Nodes)
					childNode.Height = height;
			}

			/// <summary>
			/// Same rule as MakeSameHeight for widths. Example: widths 80 and 120 with a starting
			/// value of 140 become 140 each. A node with no children leaves everything unchanged.
			/// </summary>
			public static void MakeSameWidth(IMenuLinkNode node, int width)
			{
				foreach (IMenuLinkNode childNode in node.Nodes)
					width = Math.Max(childNode.Width, width);
				foreach (IMenuLinkNode childNode in node.Nodes)
					childNode.Width = width;
			}
		}

		/// <summary>
		/// Lays top-level items out as cells in one table row under client name "sllmh", and gives
		/// its popups a vertical manager.
		/// </summary>
		public class HorizontalLayoutManager : LayoutManagerImpl
		{
			public HorizontalLayoutManager(string clientSideName) : base(clientSideName)
			{
			}

			public HorizontalLayoutManager() : base("sllmh")
			{
			}

			public override void WriteHeader(HtmlTextWriter writer)
			{
				writer.Write("<table border=0 cellpadding=0 cellspacing=0><tr><td>");
			}

			public override void WriteSeparator(HtmlTextWriter writer)
			{
				writer.Write("</td><td>");
			}

			public override void WriteFooter(HtmlTextWriter writer)
			{
				writer.Write("</td></tr></table>");
			}

			/// <summary>
			/// Created lazily on first access, then reused for every popup under this manager.
			/// </summary>
			private ILayoutManager clm = null;

			public override ILayoutManager ChildLayoutManager
			{
				get
				{
					if (clm == null)
						clm = new VerticalLayoutManager();
					return clm;
				}
			}

			/// <summary>
			/// The size offset is ignored. Popup children only get a common height.
			/// </summary>
			public override void UpdatePopupSize(IMenuLinkNode node, Size sizeOffset)
			{
				MakeSameHeight(node, 0);
			}

			public override void UpdateTopLevelSize(IMenuLinkNode node)
			{
				MakeSameHeight(node, 0);
			}
		}

		/// <summary>
		/// Lays items out as one table row each under client name "sllmv". Its popups use
		/// ChildVerticalLayoutManager.
		/// </summary>
		[Serializable]
		public class VerticalLayoutManager : LayoutManagerImpl
		{
			public VerticalLayoutManager(string clientSideName) : base(clientSideName)
			{
			}

			public VerticalLayoutManager() : base("sllmv")
			{
			}

			public override void WriteHeader(HtmlTextWriter writer)
			{
				writer.Write("<table border=0 cellpadding=0 cellspacing=0><tr><td>");
			}

			public override void WriteSeparator(HtmlTextWriter writer)
			{
				writer.Write("</td></tr><tr><td>");
			}

			public override void WriteFooter(HtmlTextWriter writer)
			{
				writer.Write("</td></tr></table>");
			}

			/// <summary>
			/// Marked NonSerialized, so after deserialization the field is null and the getter
			/// simply creates a new child manager.
			/// </summary>
			[NonSerialized]
			private ILayoutManager clm = null;

			public override ILayoutManager ChildLayoutManager
			{
				get
				{
					if (clm == null)
						clm = new ChildVerticalLayoutManager();
					return clm;
				}
			}

			/// <summary>
			/// The popup's children are widened to at least the node's own width minus the offset.
			/// Example: width 150 with offset 10 gives a minimum of 140.
			/// </summary>
			public override void UpdatePopupSize(IMenuLinkNode node, Size sizeOffset)
			{
				MakeSameWidth(node, node.Width - sizeOffset.Width);
			}

			/// <summary>
			/// At top level the vertical manager gives all items the widest width, starting from 0.
			/// </summary>
			public override void UpdateTopLevelSize(IMenuLinkNode node)
			{
				MakeSameWidth(node, 0);
			}
		}

		/// <summary>
		/// Uses the parameterless VerticalLayoutManager constructor, so its client name is also
		/// "sllmv".
		/// </summary>
		internal class ChildVerticalLayoutManager : VerticalLayoutManager
		{
			public ChildVerticalLayoutManager()
			{
			}

			/// <summary>
			/// Returns itself, so every deeper popup level uses this same manager.
			/// </summary>
			public override ILayoutManager ChildLayoutManager
			{
				get { return this; }
			}

			/// <summary>
			/// Unlike its base, this ignores the parent's width and the size offset. Deeper popups
			/// are only as wide as their widest child.
			/// </summary>
			public override void UpdatePopupSize(IMenuLinkNode node, Size sizeOffset)
			{
				// The Eval result is discarded.
				Object o = null;
				node.Eval("Text", ref o, false);
				MakeSameWidth(node, 0);
			}
		}

		/// <summary>
		/// Exists so OnInit can supply a horizontal top level with client name "sllmh".
		/// </summary>
		internal class DefaultLayoutManager : HorizontalLayoutManager
		{
			public DefaultLayoutManager()
			{
			}
		}

		/// <summary>
		/// Used on the server path, by RenderStaticTemplate and RenderNOSCRIPT, where real sizes
		/// are known.
		/// </summary>
		public class NodeTemplateContainer : HierarchicalLink.NodeTemplateContainer, INodeTemplateContainer
		{
			protected new IMenuLinkNode Node
			{
				get { return (IMenuLinkNode)base.Node; }
			}

			public NodeTemplateContainer(IMenuLinkNode node) : base(node)
			{
			}

			/// <summary>
			/// Returns the inner width: the node width minus the template set's width offset.
			/// Example: width 120 with offset 10 gives "110".
			/// </summary>
			public string Width
			{
				get
				{
					// The node's Owner must implement IMenuLinkUtils. With no template control,
					// the offset lookup needs NodesDesc to be built.
					return (Node.Width - ((IMenuLinkUtils)Node.Owner).GetNodeWidthOffset(Node)).ToString();
				}
			}

			public string Height
			{
				get
				{
					// Example: height 30 with a height offset of 4 gives "26".
					return (Node.Height - ((IMenuLinkUtils)Node.Owner).GetNodeHeightOffset(Node)).ToString();
				}
			}
		}

		/// <summary>
		/// Bound once per template for the client, so sizes cannot be known yet and placeholders
		/// are returned instead.
		/// </summary>
		public class ScriptedNodeTemplateContainer : DHTMLHierarchicalLink.ScriptedNodeTemplateContainer,
			INodeTemplateContainer
		{
			public ScriptedNodeTemplateContainer(IMenuLinkNode node) : base(node)
			{
			}

		    public virtual string Width
			{
				get
				{
					// "<%innerWidth%>" and the similar markers are left for the client script to
					// fill in, and TemplateDesc.Render splits on these markers.
					return "<%innerWidth%>";
				}
			}

			public virtual string Height
			{
				get
				{
					return "<%innerHeight%>";
				}
			}
		}

		/// <summary>
		/// The popup container gets its own markers, so the client can tell container sizes apart
		/// from item sizes.
		/// </summary>
		public class ScriptedPopupContainerTemplateContainer : ScriptedNodeTemplateContainer
		{
			public ScriptedPopupContainerTemplateContainer(IMenuLinkNode node) : base(node)
			{
			}

			public override string Width
			{
				get
				{
					return "<%cInnerWidth%>";
				}
			}

			public override string Height
			{
				get
				{
					return "<%cInnerHeight%>";
				}
			}
		}

		/// <summary>
		/// Renders one template as a client-side object, created with prefix "slt", from literal
		/// pieces, placeholder names and two size offsets.
		/// </summary>
		protected class TemplateDesc : DHTMLHierarchicalLink.TemplateDesc
		{
			private IMenuLinkTemplateSet templateSet;
			private Size sizeOffset;

			private IRootContext rootContext;

			public IMenuLinkTemplateSet TemplateSet
			{
				get { return templateSet; }
			}

			public TemplateDesc(IMenuLink link, IMenuLinkTemplateSet templateSet, ITemplate template, Size sizeOffset)
				: base("slt", link, template)
			{
				this.templateSet = templateSet;
				this.sizeOffset = sizeOffset;

				// The root context is fetched once per descriptor and later used to render each
				// piece of the template.
				rootContext = RootContext.GetContext(link.SmartLinkContext.HttpContext, null);
			}

			protected override DHTMLHierarchicalLink.ScriptedNodeTemplateContainer CreateContainer()
			{
				// The container wraps the root node, because the template is rendered once with
				// placeholders rather than once per node.
				return new ScriptedNodeTemplateContainer((IMenuLinkNode)Link.RootNode);
			}

			public override void Render(HtmlTextWriter writer)
			{
				// The cast holds because both CreateContainer overrides return
				// ScriptedNodeTemplateContainer or a subclass of it.
				ScriptedNodeTemplateContainer container = (ScriptedNodeTemplateContainer)CreateContainer();
				Template.InstantiateIn(container);
				container.DataBind();

				// Parameters collected while data binding become client data names of this
				// template descriptor.
				foreach (string s in container.Parameters)
					ClientSideData.Add(s);

				string template = container.GetScriptedTemplate();

				ArrayList createParams = new ArrayList();
				int prevIndex = 0;
				// Splits the scripted template on "<%" and "%>" into alternating literal and
				// placeholder pieces, so createParams always starts with a literal and even
				// indexes are literals. Example: "a<%w%>b" gives "a", "w", "b". A trailing "<%"
				// with nothing after it ends the loop, but an opening "<%" with no closing "%>"
				// throws.
				while (true)
				{
					int i = template.IndexOf("<%", prevIndex);
					if (i == -1)
						i = template.Length;

					// Every piece, literal or placeholder, passes through rootContext.RenderString
					// before it is stored.
					createParams.Add(rootContext.RenderString(template.Substring(prevIndex, i - prevIndex), writer).ToString());

					// Skipping two characters steps past "<%". When no marker was found, i equals
					// the length, so prevIndex goes past the end and the loop stops.
					prevIndex = i + 2;
					// Trace for "a<%w%>b", length 7: "<%" at 1 adds "a" and prevIndex becomes 3.
					// "%>" at 4 adds "w" and prevIndex becomes 6. No further "<%" makes i 7, adds
					// "b", and prevIndex 9 stops the loop. A template ending in "%>" adds one last
					// empty literal, and an empty template yields one empty literal.
					if (prevIndex >= template.Length)
						break;

					i = template.IndexOf("%>", prevIndex);
					if (i == -1)
						throw new ArgumentException("Invalid template format");

					createParams.Add(rootContext.RenderString(template.Substring(prevIndex, i - prevIndex), writer).
						ToString());

					prevIndex = i + 2;
				}

				// The size offset is always appended after the template pieces, so the client-side
				// constructor reads the last two arguments as width and height offsets.
				createParams.Add(sizeOffset.Width.ToString());
				createParams.Add(sizeOffset.Height.ToString());

				// The create script receives the pieces followed by the two size offsets.
				RenderCreateScript(writer, (string[])createParams.ToArray(typeof(string)));
			}
		}

		/// <summary>
		/// Used only for popup containers. It differs from its base only in the container it
		/// creates.
		/// </summary>
		protected class PopupContainerTemplateDesc : TemplateDesc
		{
			public PopupContainerTemplateDesc(IMenuLink link, IMenuLinkTemplateSet templateSet, ITemplate template, Size sizeOffset) :
				base(link, templateSet, template, sizeOffset)
			{
			}

			protected override DHTMLHierarchicalLink.ScriptedNodeTemplateContainer CreateContainer()
			{
                return new ScriptedPopupContainerTemplateContainer((IMenuLinkNode)Link.RootNode);
			}
		}

		/// <summary>
		/// Created with prefix "slts". One instance is shared by every node whose key matches in
		/// BuildTemplateSetDesc.
		/// </summary>
		private class TemplateSetDesc : DHTMLHierarchicalLink.TemplateSetDesc
		{
			private TemplateDesc normal = null;
			private TemplateDesc active = null;
			private TemplateDesc popupContainer = null;

			private IMenuLinkTemplateSet templateSet = null;

			/// <summary>
			/// Type and kind of the node that created this descriptor. They select the popup
			/// offsets in Render for all nodes sharing it.
			/// </summary>
			private NodeType type;
			private NodeKind kind;

			/// <summary>
			/// Hides the base member and casts Owner, so Owner must be an IMenuLink.
			/// </summary>
			public new IMenuLink MenuLink
			{
				get { return (IMenuLink)Owner; }
			}

			public IMenuLinkTemplateSet TemplateSet
			{
				// Built one of two ways. The non-DHTML form stores the set directly, and the DHTML
				// form derives it from the normal template descriptor.
				get { return templateSet == null ? normal.TemplateSet : templateSet; }
			}

			public TemplateDesc Normal
			{
				get { return normal; }
			}

			public TemplateDesc Active
			{
				get { return active; }
			}

            public TemplateDesc PopupContainer
 			{
                get { return popupContainer; }
            }

			/// <summary>
			/// The non-DHTML form. Only templateSet is stored, and the template descriptors stay
			/// null.
			/// </summary>
			public TemplateSetDesc(IMenuLink menuLink, IMenuLinkTemplateSet templateSet, NodeType type, NodeKind kind)
				: base(menuLink, "slts")
			{
				this.type = type;
				this.kind = kind;

                normal = null;
				active = null;
				popupContainer = null;
                this.templateSet = templateSet;
			}

			/// <summary>
			/// The DHTML form. templateSet stays null, so TemplateSet is read through the normal
			/// descriptor.
			/// </summary>
			public TemplateSetDesc(IMenuLink menuLink, TemplateDesc normal, TemplateDesc active, NodeType type,
				NodeKind kind, TemplateDesc popupContainer)
                : base(menuLink, "slts")
			{
				this.type = type;
				this.kind = kind;

                this.normal = normal;
				this.active = active;
				this.popupContainer = popupContainer;
                this.templateSet = null;
			}

			public override void Render(HtmlTextWriter writer)
			{
				// Both offsets come from the set's delegates with the stored type and kind, and
				// are computed before the argument count is chosen.
				Size normalPopupOffset = TemplateSet.PopupOffset(type, kind);
				Size normalChildPopupOffset = TemplateSet.ChildPopupOffset(type, kind);

				// Without a popup container there are six arguments. With one, the container
				// instance, its offset and its size offset are appended, making eleven.
				if (PopupContainer == null)
				{
					RenderCreateScript(writer, new string[] {
						normal.InstanceExpression,
						active.InstanceExpression,
						normalPopupOffset.Width.ToString(),
						normalPopupOffset.Height.ToString(),
						normalChildPopupOffset.Width.ToString(),
						normalChildPopupOffset.Height.ToString()
					});
				}
				else
				{
					// The container offset is read only when a container exists, and the
					// container's size offset is appended after it.
					Size popupContainerOffset = TemplateSet.PopupContainerOffset;

					RenderCreateScript(writer, new string[] {
						normal.InstanceExpression,
						active.InstanceExpression,
						normalPopupOffset.Width.ToString(),
						normalPopupOffset.Height.ToString(),
						normalChildPopupOffset.Width.ToString(),
						normalChildPopupOffset.Height.ToString(),
						popupContainer.InstanceExpression,
						popupContainerOffset.Width.ToString(),
						popupContainerOffset.Height.ToString(),
						TemplateSet.PopupContainerSizeOffset.Width.ToString(),
						TemplateSet.PopupContainerSizeOffset.Height.ToString()
					});
				}
			}
		}

		/// <summary>
		/// Menu-specific node descriptor, with prefix "sln" and client node parser "slmnc". It
		/// carries the kind and type that CompleteDescriptor assigns.
		/// </summary>
		private class NodeDesc : DHTMLHierarchicalLink.NodeDesc
		{
            private NodeKind kind;
			private NodeType type;

			protected override string CsNodesParser
			{
				get { return "slmnc"; }
			}

			public new TemplateSetDesc TemplateSet
			{
				get { return (TemplateSetDesc)base.TemplateSet; }
				set { base.TemplateSet = value; }
			}

			/// <summary>
			/// Adds only the values the client needs beyond the defaults. Example: a node with a
			/// manager named "sllmv" and PopupAlign Left adds "lmi" = "sllmv" and "pa" = 2.
			/// </summary>
			protected override void OnDataBind(IDictionary dataBindings)
			{
				IMenuLinkNode node = (IMenuLinkNode)Node;

				ILayoutManager lm = node.LayoutManager;
				// A manager with a null or empty client name is left out, just like a node with no
				// manager.
				if (lm != null && lm.ClientSideName != null && lm.ClientSideName != String.Empty)
					dataBindings["lmi"] = lm.ClientSideName;

				// Inherited alignment is left out of the bindings, so the value from the client
				// side applies.
				if (node.PopupAlign != Align.Inherited)
					dataBindings["pa"] = (int)node.PopupAlign;
				if (node.PopupVAlign != VAlign.Inherited)
					dataBindings["pva"] = (int)node.PopupVAlign;
			}

			/// <summary>
			/// Binds the Normal and Active template descriptors of this node's set. These exist
			/// only for sets built in the rich DHTML form.
			/// </summary>
			protected override void OnBindTemplates(IList templates)
			{
				templates.Add(TemplateSet.Normal);
				templates.Add(TemplateSet.Active);
			}

			/// <summary>
			/// Set by CompleteDescriptor, or by RootNodeDesc for the root. Read by the size and
			/// offset lookups.
			/// </summary>
			public NodeKind Kind
			{
				get { return kind; }
				set { kind = value; }
			}

			public NodeType Type
			{
				get { return type; }
				set { type = value; }
			}

            public NodeDesc(NodeDesc parent, IHierarchicalLinkNode node) : base("sln", parent, node)
			{
			}
		}

		/// <summary>
		/// The root descriptor, created by CreateRootNodeDesc with no parent.
		/// </summary>
		private class RootNodeDesc : NodeDesc
		{
			public RootNodeDesc(IHierarchicalLinkNode node) : base(null, node)
			{
				// The root is fixed as a Default leaf, because CompleteChildDescriptors tags only
				// children.
				Kind = NodeKind.Default;
				Type = NodeType.Leaf;
			}
		}
		#endregion
	}
}
