namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web.UI;
	using System.Collections.Specialized;

	/// <summary>
	/// Defines interface for hierarchical link descendants.
	/// </summary>
	public interface IHierarchicalLink: ISmartLink
	{
		/// <summary>
		/// Gets map of relative and absolute fields.
		/// </summary>
		StringDictionary FieldsInterchangeability { get; }
		
		/// <summary>
		/// Gets or sets maximal allowed link tree depth.
		/// </summary>
		int MaxDepth { get; set; }

		/// <summary>
		/// Gets a collection of data bound fields, whose values are to be stored in
		/// client-side script object and not rendered as HTML attributes.
		/// </summary>
		StringCollection ClientSideDataItems { get; }

		/// <summary>
		/// Gets or sets URL used as a root of relative URLs.
		/// </summary>
		string DataBoundUrlRoot { get; set; }

		/// <summary>
		/// Gets or sets a virtual root node. If set, any path informations
		/// (QueryID attribute and SelectionState parameter) are calculated
		/// relatively to the RootNode. This comes in handy when you want to
		/// restrict displaying a tree to some part after given node.
		/// </summary>
		IHierarchicalLinkNode VirtualRoot { get; set; }

		/// <summary>
		/// Gets or sets current selection state mode.
		/// </summary>
		SelectionStateMode SelectionStateMode { get; set; }

		/// <summary>
		/// Gets or sets an identifier of root node, which is selected by default
		/// in the case there is no ID explicitly given. The built-in root link
		/// will be used for this purpose.
		/// </summary>
		string DefaultNodeID { get; set; }

		/// <summary>
		/// Gets or sets the relative data bound fields.
		/// </summary>
		string[] RelativeDataBoundFields { get; set; }

		/// <summary>
		/// Gets or sets name of data bound field, whose value specifies whether
		/// server click on given link should raise post back.
		/// </summary>
		string EnablePostBackField { get; set; }

		/// <summary>
		/// Gets or sets name of data bound field, whose values specifies CustomType
		/// property.
		/// </summary>
		string CustomTypeField { get; set; }

		/// <summary>
		/// Gets or sets name of data bound field, whose value specifies whether link
		/// is to be displayed. This is especially usefull when accessing tree structure
		/// through node factory delegate.
		/// </summary>
		string VisibleField { get; set; }

		/// <summary>
		/// Gets or sets value the disabled field is to be compared to in order to return
		/// true value, when checking node being enabled.
		/// </summary>
		string DisabledType { get; set; }

		/// <summary>
		/// Gets or sets name of disabled field.
		/// </summary>
		string DisabledField { get; set; }

		/// <summary>
		/// Gets or sets name of non selectable field.
		/// </summary>
		string NonSelectableField { get; set; }

		/// <summary>
		/// Gets or sets a content of clientside data property.
		/// </summary>
		string ClientSideData { get; set; }
		
		/// <summary>
		/// Gets or sets a serializable data.
		/// </summary>
		string SerializableData { get; set; }

		/// <summary>
		/// Gets a collection of data bound values which are to be serialized
		/// into text.
		/// </summary>
		StringCollection SerializableDataItems { get; }

		/// <summary>
		/// Gets a collection of default parameter values.
		/// </summary>
		NameValueCollection DefaultValues { get; }

		/// <summary>
		/// Gets or sets a value specifying whether branch nodes are to be
		/// rendered as client side hierarchical menu or tree.
		/// </summary>
		bool EnableBranchNodes { get; set; }

		/// <summary>
		/// Gets an extension container of root node.
		/// </summary>
		/// <remarks>
		/// The built-in root node is used in the case <see cref="EnableRootNode"/>
		/// property is set to true, or the links tree structure is different from
		/// the description - the root node has so-called real root node as its single
		/// child.
		/// </remarks>
		IHierarchicalLinkNode RootNode { get; }

		/// <summary>
		/// Gets or sets a value specifying whether built-in root node is to be
		/// used.
		/// </summary>
		bool EnableRootNode { get; set; }

		/// <summary>
		/// Gets or sets currently selected node (default). The built-in root node is
		/// returned if there is currently no selection.
		/// </summary>
		IHierarchicalLinkNode SelectedNode { get; set; }

		/// <summary>
		/// Gets or sets an URL to the hierarchical XML data source.
		/// </summary>
		string XmlDataSource { get; set; }

		/// <summary>
		/// Gets or sets a data to be used as a hierarchical data source.
		/// </summary>
		object DataSource { get; set; }

		/// <summary>
		/// Gets or sets an identifier of data member within the data source the link is to get the hierarchical data from.
		/// </summary>
		string DataMember { get; set; }

		/// <summary>
		/// Gets or sets a data item field which title is to be equal to the data items
		/// unique key, which can be used when querying RDBMS.
		/// </summary>
		string DataKeyField { get; set; }

		/// <summary>
		/// Gets or sets a data item field which title is to be equal to the data items
		/// parent unique key, which can be used when querying RDBMS.
		/// </summary>
		string DataParentKeyField { get; set; }
		
		/// <summary>
		/// Gets or sets delegate used to retrieve children data.
		/// </summary>
		/// <remarks>
		/// The root link calls this delegate only for root node children.
		/// Every other node calls it for itself only if it has not any children yet.
		/// The root link uses this delegate to create only first level nodes,
		/// therefore any virtual branch nodes created by this method are to create
		/// their children themselves (by calling delegate explicitly  again).
		/// </remarks>
		GetChildren GetChildrenDelegate { get; set; }

		/// <summary>
		/// Gets or sets a data item field which title is to be equal to the content
		/// control page relative Url.
		/// </summary>
		string ContentControlField { get; set; }

		/// <summary>
		/// Gets or sets a data item field which title is to be equal to the content
		/// container unique key or name.
		/// </summary>
		string ContentContainerField { get; set; }

		/// <summary>
		/// Gets or sets a data item field which title is to be equal to the data bound
		/// Url root. This is useful if you want to specify root of relative Urls outside
		/// of node scope, therefore to have following relations: 
		/// DataBoundUrlRoot -> BaseUrl -> StaticUrl.
		/// </summary>
		string DataBoundUrlRootField { get; set; }

		/// <summary>
		/// Gets or sets a data item field which is to be used as the BaseUrl properly.
		/// </summary>
		string BaseUrlField { get; set; }

		/// <summary>
		/// Gets or sets data item field which is to be used as the StaticUrl properly. 
		/// </summary>
		string StaticUrlField { get; set; }

		/// <summary>
		/// Gets or sets data item field which is to be used as the Target properly.
		/// </summary>
		string TargetField { get; set; }

		/// <summary>
		/// Gets or sets comma seperated list of data item fields which are to be only
		/// used internally by the node (will not be added to the DOM as attributes).
		/// </summary>
		string RelativeFields { get; set; }

		/// <summary>
		/// Gets or sets comma seperated list of data item fields which names are to
		/// be put into an executable scripting block at the page top. The block is
		/// used by clientside behaviors to preload images (Rollover behavior).
		/// </summary>
		string PreLoadImageFields { get; set; }

		/// <summary>
		/// Gets or sets hide empty branches.
		/// </summary>
		bool HideEmptyBranches { get; set; }

		/// <summary>
		/// Fires NodeCreated event.
		/// </summary>
		event HierarchicalLinkNodeEventHandler NodeCreated;

		/// <summary>
		/// Fires NodeDataBound event.
		/// </summary>
		event HierarchicalLinkNodeEventHandler NodeDataBound;
	}
}
