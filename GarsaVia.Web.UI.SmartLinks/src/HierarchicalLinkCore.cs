using System;
using System.Collections;
using System.Collections.Specialized;
using System.Data;
using System.Web;
using System.Web.UI;
using System.Xml;


namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// Represents the core link functionality of a SmartLink with
	/// hierarchical nodes.
	/// </summary>
	public abstract class HierarchicalLinkCore : SmartLinkCore, IHierarchicalLinkCore, IHierarchicalLinkNode
	{
		#region Properties

		#region IsQueryIDDefined

		/// <summary>
		/// Gets a value indicating whether the query id of the link is defined.
		/// </summary>
		/// <value>Always <see langword="true"/>.</value>
		public bool IsQueryIDDefined
		{
			get
			{
				// A hierarchical core always counts as having a query id, which lets
				// RootNode.QueryID be compared during binding and lookup.
				return true;
			}
		}

		#endregion

		#region NonSelectable

		private bool nonselectable = false;
		/// <summary>
		/// Gets or sets a value indicating whether the control can be selected.
		/// </summary>
		/// <value>A value indicating whether the control can be selected.</value>
		public bool NonSelectable
		{
			get
			{
				return nonselectable;
			}
			set
			{
				nonselectable = value;
			}
		}

		#endregion

		#region NonSelectableField

		private string nonselectablefield = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will determine
		/// whether the control can be selected.
		/// </summary>
		/// <value>The name of the field that determines whether the
		/// control can be selected.</value>
		public string NonSelectableField
		{
			get
			{
				return nonselectablefield;
			}
			set
			{
				nonselectablefield = value;
			}
		}

		#endregion

		#region FieldsInterchangeability

		private StringDictionary fieldsInterchangeability = new StringDictionary();
		/// <summary>
		/// Gets a field interchangeability table for dynamic data mapping.
		/// </summary>
		/// <value>The query param to field mapping table.</value>
		public StringDictionary FieldsInterchangeability
		{
			get
			{
				return fieldsInterchangeability;
			}
		}

		#endregion

		#region IsDataBound

		private bool isDataBound = false;
		/// <summary>
		/// Gets a value indicating whether a data bind operation was performed.
		/// </summary>
		/// <value><see langword="true"/> if last data bind operation was
		/// successful; otherwise, <see langword="false"/>.</value>
		public override bool IsDataBound
		{
			get
			{
				return isDataBound;
			}
		}

		#endregion

		#region HideEmptyBranches

		private bool hideEmptyBranches = true;
		/// <summary>
		/// Gets or sets a value indicating whether to hide branches with no leaves
		/// with rendered content.
		/// </summary>
		/// <value>
		/// <see langword="true"/> to hide empty branches; otherwise, <see langword="false"/>.
		/// <see langword="true"/> by default.
		/// </value>
		public bool HideEmptyBranches
		{
			get
			{
				return hideEmptyBranches;
			}
			set
			{
				hideEmptyBranches = value;
			}
		}

		#endregion

		#region DisabledField

		private string disabledField = null;
		/// <summary>
		/// The name of the field that indicates whether the node is disabled.
		/// </summary>
		/// <value>
		/// the name of the field that indicates whether the node is disabled.
		/// default value is <see langword="null"/>.
		/// </value>
		public string DisabledField
		{
			get
			{
				return disabledField;
			}
			set
			{
				disabledField = value;
			}
		}

		#endregion

		#region Security

		/// <summary>
		/// Ensures that the specified node can be selected by checking its security
		/// constraints.
		/// </summary>
		/// <param name="node">The node whose security constraints to test.</param>
		/// <exception cref="System.Security.SecurityException">The calling code does not
		/// have permissions to select the specified node.</exception>
		public void Demand(IHierarchicalLinkNode node)
		{
			FireCheckPermissions(node);
		}

		/// <summary>
		/// Ensures that the entire sitemap can be traversed by checking security
		/// constraints of every node.
		/// </summary>
		/// <exception cref="System.Security.SecurityException">The calling code does not
		/// have permissions to select the specified node.</exception>
		public void Demand()
		{
			RootNode.Demand();
		}

		#endregion

		#region Disabled

		/// <summary>
		/// Gets or sets a value indicating whether the node will be disabled.
		/// </summary>
		/// <value><see langword="true"/> if the control is disabled; otherwise,
		/// <see langword="false"/>.</value>
		public bool Disabled
		{
			get
			{
				return RootNode.Disabled;
			}
			set
			{
				RootNode.Disabled = value;
			}
		}

		#endregion

		#region DisabledType

		private string disabledType = "Disabled";
		/// <summary>
		/// Gets or sets the custom type used when the smart link
		/// is disabled.
		/// </summary>
		/// <value>
		/// The custom type of the smart link when disabled.
		/// Default value is <c>"Disabled"</c>.
		/// </value>
		public string DisabledType
		{
			get
			{
				return disabledType;
			}
			set
			{
				disabledType = value;
			}
		}

		#endregion

		#endregion

		#region ViewState persistence

		object IHierarchicalLinkNode.Save()
		{
			return RootNode.Save();
		}

		void IHierarchicalLinkNode.Load(object state)
		{
			RootNode.Load(state);
		}

		/// <summary>
		/// Performs a recursive save within a node.
		/// </summary>
		/// <param name="node">The node to save.</param>
		/// <returns>The object that represents node state.</returns>
		protected virtual object SaveNode(IHierarchicalLinkNode node)
		{
			// Prepare local state array
			object[] state = new object[2];
			// Save the node itself
			state[0] = node.Save();
			// Prepare child collection array
			object[] childState = new object[node.Nodes.Count];
			// Layout of each node's state is [own state, array of child states], and LoadNode
			// reads the same shape back.
			state[1] = childState;
			// Recursively save node children
			for(int index=0; index<childState.Length; index++)
			{
				childState[index] = SaveNode(node.Nodes[index]);
			}

			// Return local view state
			return state;
		}

		/// <summary>
		/// Performs a recursive load within a node.
		/// </summary>
		/// <param name="node">The node to load.</param>
		/// <param name="data">The view state object of the node.</param>
		protected virtual void LoadNode(IHierarchicalLinkNode node, object data)
		{
			// Convert data into local viewstate array
			object[] anode = (object[])data;
			// Load current node's state
			node.Load(anode[0]);

			// Convert child state array
			object[] children = (object[])anode[1];
			// Loading adds child nodes and does not clear existing ones. It must therefore run on
			// an empty tree, or the restored nodes are appended after any already present.
			IHierarchicalLinkNode child;
			// Recursively iterate through all child states
			foreach(object childdata in children)
			{
				// Create child node
				child = node.Nodes.Add();
				// Recursively load child node state
				LoadNode(child, childdata);
			}
		}

		/// <summary>
		/// Saves any state that has been modified after the <see cref="Control.TrackViewState"/> method.
		/// </summary>
		/// <returns>Returns the <see cref="HierarchicalLinkCore"/> object's current view state. If there
		/// is no view state associated with the control, the object returns <see langword="null"/>.</returns>
		public override object SaveViewState(object baseState)
		{
			// Prepare local viewstate
			object[] state = new object[3];

			// Save base LinkCore state
			state[0] = base.SaveViewState(baseState);
			// Save HierarchicalLink node tree
			state[1] = SaveNode(RootNode);
			// Save local HierarchicalLinkCore state
            System.Collections.Hashtable state2 = new System.Collections.Hashtable();

            // maxDepth
			if(MaxDepth != -1)
				state2["MaxDepth"] = MaxDepth;

			// clientSideData
			if (clientSideDataItems.Count != 0)
			{
				// Duplicate names are dropped before saving. For example, items a, b, a are stored
				// as a, b.
				StringCollection col = new StringCollection();
				foreach (string item in clientSideDataItems)
					if(!col.Contains(item))
						col.Add(item);
				state2["ClientSideDataItems"] = col;
			}

			// virtualRoot
			if (virtualRoot != null && virtualRoot != RootNode)
				state2["VirtualRoot"] = virtualRoot.QueryID;

			// SelectionStateMode
			if(SelectionStateMode != SelectionStateMode.Path)
				state2["SelectionStateMode"] = SelectionStateMode;

			// defaultNodeID
			if (DefaultNodeID != null)
				state2["DefaultNodeID"] = DefaultNodeID;

			// DisabledType
			if(DisabledType != "Disabled")
				state2["DisabledType"] = DisabledType;

			// Save the rest of the view state
			state[2] = state2;

			// Return local state array
			return state;
		}
		/// <summary>
		/// Restores view-state information from a previous request that was saved with the <see cref="SaveViewState"/> method.
		/// </summary>
		/// <param name="savedState">An object that represents the control state to restore.</param>
		public override object LoadViewState(object savedState)
		{
			// Convert view state to hierarchical link core's load info array
			object[] state = (object[])savedState;

			#region Node Tree
			// Load node tree state
			LoadNode(RootNode, state[1]);
			#endregion

			#region Local State
			System.Collections.Hashtable state2 = (System.Collections.Hashtable)state[2];

			// Load maxDepth
            object tmp = state2["MaxDepth"];
			if(tmp != null)
				MaxDepth = (int)tmp;

			// load clientSideData
			tmp = state2["ClientSideDataItems"];
			if (tmp != null)
				clientSideDataItems = (StringCollection) tmp;

			// Load virtualRoot
			tmp = state2["VirtualRoot"];
			// The tree has already been restored above, so the search for the virtual root can
			// succeed.
			if(tmp != null)
				VirtualRoot = Nodes.Find((string)tmp);

			// Load SelectionStateMode
			tmp = state2["SelectionStateMode"];
			if(tmp != null)
				SelectionStateMode = (SelectionStateMode)tmp;

			// Load defaultNodeID
			tmp = state2["DefaultNodeID"];
			if(tmp != null)
				DefaultNodeID = (string)tmp;

			// DisabledType
			tmp = state2["DisabledType"];
			if(tmp != null)
				DisabledType = (string)tmp;

			#endregion

			// Restore Hierarchical Link core state
			return base.LoadViewState(state[0]);
		}


		#endregion

		#region EnablePostBackField

		private string enablePostBackField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will determine
		/// whether the control will post back.
		/// </summary>
		/// <value>The name of the field that determines whether the
		/// control will post back.</value>
		public string EnablePostBackField
		{
			get
			{
				return enablePostBackField;
			}
			set
			{
				enablePostBackField = value;
			}
		}

		#endregion

		#region CustomTypeField

		private string customTypeField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will determine
		/// the custom type of the hierarchical link node.
		/// </summary>
		/// <value>The name of the field that determines the
		/// custom type of the node.</value>
		public string CustomTypeField
		{
			get
			{
				return customTypeField;
			}
			set
			{
				customTypeField = value;
			}
		}

		#endregion

		#region VisibleField

		private string visibleField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will determine
		/// the visibility of the node during data binding.
		/// </summary>
		/// <value>The name of the field that determines the
		/// visibility of the node.</value>
		/// <remarks>This value is ignored if the node is not data bound.</remarks>
		public string VisibleField
		{
			get
			{
				return visibleField;
			}
			set
			{
				visibleField = value;
			}
		}

		#endregion

		#region MaxDepth

		private int maxDepth=-1;
		/// <summary>
		/// Gets or sets the maximum number of nodes that will be traversed
		/// before the link enters allowed depth mode.
		/// </summary>
		/// <value>The maximum number of node levels allowed before maximum
		/// depth mode takes place.</value>
		public int MaxDepth
		{
			get
			{
				return maxDepth;
			}
			set
			{
				maxDepth = value;
			}
		}

		#endregion

		#region ClientSideData

		private string clientSideData = null;
		/// <summary>
		/// Gets or sets the query attribute names from the HierarchicalLink node
		/// state string that belongs to the client.
		/// </summary>
		/// <value>The nodes state array field that contains node
		/// client state information.</value>
		public string ClientSideData
		{
			get
			{
				return clientSideData;
			}
			set
			{
				clientSideData = value;
				// Whitespace-only input is treated as null. New names are merged into the existing
				// items, not replacing them, and until OnContainerInit creates the collection the
				// merge does nothing.
				if(clientSideData!=null)
				{
					clientSideData = clientSideData.Trim();
					if(clientSideData==string.Empty)
						clientSideData = null;
				}
				MergeDataItems(clientSideDataItems, clientSideData);
			}
		}

		#endregion

		#region SerializableData

		private string serializableData = null;
		/// <summary>
		/// Gets or sets the query attribute names from the HierarchicalLink node
		/// state string that can be serialized.
		/// </summary>
		/// <value>The nodes state array field that contains node
		/// serializable information.</value>
		public string SerializableData
		{
			get
			{
				return serializableData;
			}
			set
			{
				serializableData = value;
				if(serializableData!=null)
				{
					serializableData = serializableData.Trim();
					if(serializableData==string.Empty)
						serializableData = null;
				}
				MergeDataItems(serializableDataItems, serializableData);
			}
		}

		#endregion

		#region ClientSideDataItems

		private StringCollection clientSideDataItems = null;
		/// <summary>
		/// Contains the query attribute names from the HierarchicalLink node.
		/// </summary>
		public StringCollection ClientSideDataItems
		{
			get
			{
				return clientSideDataItems;
			}
		}

		#endregion

		#region SerializableDataItems

		private StringCollection serializableDataItems = null;
		/// <summary>
		/// Contains the query attribute names from the HierarchicalLink node
		/// state string that can be serialized.
		/// </summary>
		public StringCollection SerializableDataItems
		{
			get
			{
				return serializableDataItems;
			}
		}

		#endregion

		#region CustomType

		private string customType = null;
		/// <summary>
		/// Gets or sets the custom type of the hierarchical link which
		/// determines the behavior of the link's subelements and nodes.
		/// </summary>
		/// <value>The custom type of the hierarchical link.</value>
		public string CustomType
		{
			get
			{
				if(customType != null && customType != string.Empty)
					return customType;

				// An explicit non-empty custom type wins over the disabled type. When disabled,
				// DisabledType is read through the core's interface.
				if(Disabled)
					return ((IHierarchicalLinkCore)Core).DisabledType;
				return null;
			}
			set
			{
				customType = value;
			}
		}

		#endregion

		#region IHierarchicalLinkNode (Properties)

		bool IHierarchicalLinkNode.Eval(string name, ref object value, bool inherited)
		{
			return RootNode.Eval(name, ref value, inherited);
		}

		IHierarchicalLink IHierarchicalLinkNode.Owner
		{
			get
			{
				return (IHierarchicalLink)Control;
			}
		}

		#endregion

		#region DefaultValues

		private NameValueCollection defaultValues = new NameValueCollection();
		/// <summary>
		/// Gets the default values for data bound nodes if the value
		/// does not exist in the data source.
		/// </summary>
		/// <value>The default values for data bound properties.</value>
		public NameValueCollection DefaultValues
		{
			get
			{
				return defaultValues;
			}
		}

		#endregion

		#region VirtualRoot

		private IHierarchicalLinkNode virtualRoot = null;
		/// <summary>
		/// Gets or sets the virtual root node.
		/// </summary>
		/// <value>The virtual root node, or <see langword="Null"/> to
		/// designate the root node as virtual root.</value>
		public IHierarchicalLinkNode VirtualRoot
		{
			get
			{
				if(virtualRoot!=null)
					return virtualRoot;
				return RootNode;
			}
			set
			{
				virtualRoot = value;
			}
		}

		#endregion

		#region SelectionStateMode

		private SelectionStateMode selectionStateMode = SelectionStateMode.Path;
		/// <summary>
		/// Gets or sets the selection state mode of the hierarchical link.
		/// This value determines whether the currently selected node will
		/// include the full path of the node or just its query parameters or both.
		/// </summary>
		/// <value>The selection state mode for the hierarchical link.</value>
		public SelectionStateMode SelectionStateMode
		{
			get
			{
				return selectionStateMode;
			}
			set
			{
				selectionStateMode = value;
			}
		}

		#endregion

		#region TargetField

		private string targetField = null;
		/// <summary>
		/// Gets or sets the name of the field containing the client side
		/// target to use when the node is clicked.
		/// </summary>
		/// <value>the name of the field containing the client side
		/// target to use when node is clicked.</value>
		/// <remarks>This value is ignored if the node is not data bound.</remarks>
		public string TargetField
		{
			get
			{
				return targetField;
			}
			set
			{
				targetField = value;
			}
		}

		#endregion

		#region EnableBranchNodes

		private bool enableBranchNodes = true;
		/// <summary>
		/// Gets or sets whether to enable branch nodes.
		/// </summary>
		/// <value><see langword="true"/> to allow selection of branch nodes;
		/// <see langword="false"/> to not allow selection of branch nodes.</value>
		public bool EnableBranchNodes
		{
			get
			{
				return enableBranchNodes;
			}
			set
			{
				enableBranchNodes = value;
			}
		}

		#endregion

		#region NodeNameAttribute

		private string nodeNameAttribute = null;
		/// <summary>
		/// Gets the HTML attribute to use to enable client side nodes
		/// </summary>
		public string NodeNameAttribute
		{
			get
			{
				// The choice is computed once per instance and cached. Opera 7 and later, or other
				// browsers reporting ActiveX support, get "id"; the rest get "name".
				if(nodeNameAttribute==null)
				{
					// Cover ie6+ scenarios and cases when Opera is running with IE mode on.
					if(HttpContext.Request.UserAgent!=null && HttpContext.Request.UserAgent.IndexOf("Opera")!=-1)  // Opera
						nodeNameAttribute = HttpContext.Request.Browser.MajorVersion >= 7 ? "id" : "name";
					else  
						nodeNameAttribute = HttpContext.Request.Browser.ActiveXControls ? "id" : "name";
				}
				return nodeNameAttribute;
			}
		}

		#endregion

		#region PreLoadImageFields

		private string preloadImageFields = null;
		/// <summary>
		/// Field names of images that are to be preloaded on the client.
		/// </summary>
		public string PreLoadImageFields
		{
			get
			{
				return preloadImageFields;
			}
			set
			{
				preloadImageFields = value;
			}
		}

		#endregion

		#region RelativeDataBoundFields

		private string[] relativeDataBoundFields = null;
		/// <summary>
		/// Specifies the data boud fields for which the backslash "\" character
		/// can be applied at the beginning of each field value when the data
		/// item is loaded to construct a relative path to the DataBoundUrlRoot
		/// or StaticUrl parameter.
		/// </summary>
		public string[] RelativeDataBoundFields
		{
			get
			{
				return relativeDataBoundFields;
			}
			set
			{
				relativeDataBoundFields = value;
			}
		}

		#endregion

		#region RelativeFields

		/// <summary>
		/// Specifies the data boud fields for which the backslash "\" character
		/// can be applied at the beginning of each field value when the data
		/// item is loaded to construct a relative path to the DataBoundUrlRoot
		/// or StaticUrl parameter.
		/// </summary>
		/// <value>A comma seperated list of field names.</value>
		public string RelativeFields
		{
			get
			{
				if(relativeDataBoundFields==null)
					return null;
				return string.Join(",", relativeDataBoundFields);
			}
			set
			{
				// Value is what clients want
				if(value==null)
				{
					relativeDataBoundFields=null;
					return;
				}
				// initial assignment
				if(relativeDataBoundFields==null)
				{
					// The first assignment splits the comma list, and later assignments append to
					// it instead of replacing it; assigning null clears it. Names are not trimmed
					// here. For example, "a,b" and then "c" gives a, b, c.
					relativeDataBoundFields = value.Split(',');
					return;
				}
				// .. this is incremental addition
				System.Collections.ArrayList list = new System.Collections.ArrayList();
				list.AddRange(relativeDataBoundFields);
				list.AddRange(value.Split(','));
				relativeDataBoundFields = (string[])list.ToArray(typeof(string));
			}
		}

		#endregion

		#region DataBoundUrlRoot

		private string dataBoundUrlRoot = null;
		/// <summary>
		/// Specifies a value for the global structure to compensate for
		/// the absence of the value in the data item, if the data item is available.
		/// </summary>
		public string DataBoundUrlRoot
		{
			get
			{
				return dataBoundUrlRoot;
			}
			set
			{
				dataBoundUrlRoot = value;
			}
		}

		#endregion

		#region BaseUrlField

		/// <summary>
		/// Gets a string value that represents a relative value of the attribute.
		/// If the field parameter is present and is available in the data item
		/// at the time the node is loaded, then the respective value of the
		/// item is returned.
		/// </summary>
		/// <param name="valueName">The name of the attribute to retrieve.</param>
		/// <param name="inherited">true to consult the parent node if the attribute
		/// information is not available at the current node; otherwise, false.</param>
		/// <returns>The value associated with the the attribute.</returns>
		public object GetValue(string valueName, object defaultValue, bool inherited)
		{
			return RootNode.GetValue(valueName, defaultValue, inherited);
		}

		private string dataBoundUrlRootField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will provide
		/// the DataBoundUrlRoot value at runtime.
		/// </summary>
		/// <value>The name of the field that contains the base url for
		/// relative values.</value>
		public string DataBoundUrlRootField
		{
			get
			{
				return dataBoundUrlRootField;
			}
			set
			{
				dataBoundUrlRootField = value;
			}
		}

		#endregion

		#region StaticUrl

		private string staticUrlField = null;
		/// <summary>
		/// Specifies a static value for the data boud field.
		/// </summary>
		public string StaticUrlField
		{
			get
			{
				return staticUrlField;
			}
			set
			{
				staticUrlField = value;
			}
		}

		#endregion

		#region IHierarchicalLinkNode (Methods)

		/// <summary>
		/// Gets a null reference for this node since it's the root node.
		/// </summary>
		public IHierarchicalLinkNode Parent
		{
			get
			{
				return null;
			}
		}

		#endregion

		#region UseChildrenControls

		private bool visible = true;
		bool IHierarchicalLinkNode.Visible
		{
			get
			{
				return visible;
			}
			set
			{
				visible = value;
			}
		}

		#endregion

		#region ContentControl(Field)

		/// <summary>
		/// Invoked by the FireResponse method after the event response
		/// cycle, enumerates all nodes to prelink controls.
		/// </summary>
		protected override void PreLinkContentControls()
		{
			PreLinkContentControls(RootNode);
		}

		/// <summary>
		/// Recursively prelinks all nodes with content controls with
		/// the content container control.
		/// </summary>
		/// <param name="node">The node whose controls to prepare.</param>
		protected virtual void PreLinkContentControls(IHierarchicalLinkNode node)
		{
			// Only in visibility mode is each content control added to the container, hidden, so
			// that FinalizeLinkedContentControls can later show only the selected one.
			if(ContentLinkingMode == ContentLinkingMode.Visibility)
				if(ContentContainerControl != null)
					if(node.IsContentLinked)
					{
						node.ContentControl.Visible = false;
						ContentContainerControl.Controls.Add(node.ContentControl);
					}

			foreach(IHierarchicalLinkNode inode in node.Nodes)
				PreLinkContentControls(inode);
		}

		/// <summary>
		/// Invoked by the FireResponse method after the event response
		/// cycle, it enumerates all nodes to fire linked content controls.
		/// </summary>
		protected override void FinalizeLinkedContentControls()
		{
			if(ContentLinkingMode == ContentLinkingMode.Visibility)
			{
				// All controls are hidden first and then only the selected node's is shown, so
				// exactly one linked control is visible at most.
				HideContentControls(RootNode);
				if(SelectedNode != null)
					if(ContentContainerControl != null)
						if(SelectedNode.IsContentLinked)
							SelectedNode.ContentControl.Visible = true;
			}
		}

		/// <summary>
		/// Recursively hides all nodes with content controls.
		/// </summary>
		/// <param name="node">The node whose controls to hide.</param>
		protected virtual void HideContentControls(IHierarchicalLinkNode node)
		{
			if(ContentContainerControl != null)
				if(node.IsContentLinked)
					if(ContentLinkingMode == ContentLinkingMode.Visibility)
						node.ContentControl.Visible = false;

			foreach(IHierarchicalLinkNode inode in node.Nodes)
				HideContentControls(inode);
		}

		private string contentControlField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will provide
		/// the content control at runtime.
		/// </summary>
		/// <value>The name of the field that will provide the content
		/// control at runtime.</value>
		public string ContentControlField
		{
			get
			{
				return contentControlField;
			}
			set
			{
				contentControlField = value;
			}
		}

		#endregion

		#region InvertHref (NOT IMPLEMENTED)

		/// <summary>
		/// hidden
		/// </summary>
		protected override bool InvertHref
		{
			get
			{
				// This always reads as false; assignments are passed to the base but never seen
				// through this getter.
				return false;
			}
			set
			{
				base.InvertHref = value;
			}
		}

		#endregion

		#region BaseUrlField

		private string baseUrlField = null;
		/// <summary>
		/// Gets or sets the name of the field that, when found, will provide
		/// the BaseUrlField to use when calculating relative paths.
		/// </summary>
		public string BaseUrlField
		{
			get
			{
				return baseUrlField;
			}
			set
			{
				baseUrlField = value;
			}
		}

		#endregion

		#region HIERARCHICAL LINK STYLE

		/// <summary>
		/// Performs authorization, selection, style resolution and query token
		/// transformation first, and invokes any linked events.
		/// </summary>
		/// <param name="e">An <see cref="System.EventArgs"/> that contains the event data.</param>
		protected override void OnRequestProcessed(EventArgs e)
		{
			base.OnRequestProcessed(e);

			// If no click selected a node, the default node is used. In the Alternative model it
			// is clicked in simulation so its events fire; otherwise it is only selected.
			if(SelectedNode == null)
				if(DefaultNodeID != null)
				{
					IHierarchicalLinkNode node = FindNode(DefaultNodeID);
					if(node != null)
						if(EventModel == EventModel.Alternative)
							node.SimulateClick(null);
						else
							SelectedNode = node;
				}
		}

		/// <summary>
		/// Transforms a relative value of the attribute if the baseUrl parameter is
		/// not null or empty string. The final value represents a compound value constructed by
		/// going up the hierarchy of nodes converting it to an absolute value with respect to the
		/// baseUrl parameter.
		/// </summary>
		/// <param name="value">The value to parse.</param>
		/// <param name="baseUrl">The base url for relative path transformation.</param>
		/// <returns>The value parsed into its runtime form.</returns>
		public string TransformRelativeValue(string value, string baseUrl)
		{
			// Avoid calculations if it's unnecessary
			if(value==null || value==string.Empty || baseUrl==null || baseUrl==string.Empty)
				return value;

			// Take care of absolute values
			char c = value[0];
			// Values starting with a slash or backslash, or containing "//" or ":", count as
			// absolute and are returned unchanged.
			if(c=='/' || c=='\\' || value.IndexOf("//")!=-1 || value.IndexOf(":")!=-1)
				return value;

			// Map base url
			baseUrl = Origin.NamingContainer.ResolveUrl(baseUrl);
			// The session id is removed from the resolved base in cookieless mode, so it is not
			// embedded in the generated link.
			if(HttpContext.Session!=null && HttpContext.Session.IsCookieless)
				baseUrl = SmartLinkUtils.CleanUrlFromSessionID(baseUrl);

			// just trying to be polite on the ui...
			c = baseUrl.Length>0 ? baseUrl[baseUrl.Length-1] : ' ';

			// every scenario is calculated
			if(c=='/' || c=='\\') // ends with /
				return baseUrl + value;

			// Exactly one separator is used. For example, base "/app" with value "a.aspx" gives
			// "/app/a.aspx", and base "/app/" gives the same.
			return baseUrl + '/' + value;
		}

		/// <summary>
		/// Transforms a relative value of the attribute if the baseUrl parameter is
		/// not null or empty string. The final value represents a compound value constructed by
		/// going up the hierarchy of nodes converting it to an absolute value with respect to the
		/// baseUrl parameter.
		/// </summary>
		/// <param name="name">The name of the value to be transformed.</param>
		/// <param name="value">The value to parse.</param>
		/// <param name="baseUrl">The base url for relative path transformation.</param>
		/// <returns>The value parsed into its runtime form.</returns>
		public object TransformRelativeValue(string name, object value, string baseUrl)
		{
			// Essential RelativeDataBoundFields
			if(value==null || !(value is string) || RelativeDataBoundFields==null || Array.IndexOf(RelativeDataBoundFields, name)==-1)
				return value;

			// Do the actual work
			return TransformRelativeValue((string)value, baseUrl);
		}

		#endregion

		#region DEFAULT NODE

		private string defaultNodeID = null;
		/// <summary>
		/// Gets or sets the node ID that will be selected in the hierarchical
		/// link by default if no selection has been made in the first place.
		/// </summary>
		/// <value>the id of the node that will be selected by default.</value>
		public string DefaultNodeID
		{
			get
			{
				return defaultNodeID;
			}
			set
			{
				defaultNodeID = value;
				// In the Alternative model, setting the default also selects it at once. This
				// returns null until the nodes exist, and DataBind and OnControlInit try again
				// later.
				if(EventModel == EventModel.Alternative)
					if(RootNode != null)
					{
						SelectedNode = RootNode.Nodes.Find(defaultNodeID);
					}
			}
		}

		#endregion

		#region EVENTS

		#region INode

		public event HierarchicalLinkNodeEventHandler NodeCreated;
		/// <summary>
		/// Invokes the NodeCreated event.
		/// </summary>
		/// <param name="node">The node being created.</param>
		protected virtual void OnNodeCreated(IHierarchicalLinkNode node)
		{
			FireNodeCreated(node);
		}

		/// <summary>
		/// Fires the <see cref="NodeCreated"/> event.
		/// </summary>
		/// <param name="node">The node being created.</param>
		protected void FireNodeCreated(IHierarchicalLinkNode node)
		{
			if(this.NodeCreated != null)
				this.NodeCreated(Control, new HierarchicalLinkNodeEventArgs(node));
		}

		public event HierarchicalLinkNodeEventHandler NodeDataBound;
		/// <summary>
		/// Fires the <see cref="NodeDataBound"/> event.
		/// </summary>
		/// <param name="node">The node being data bound.</param>
		protected void FireNodeDataBound(IHierarchicalLinkNode node)
		{
			if(this.NodeDataBound != null)
				this.NodeDataBound(Control, new HierarchicalLinkNodeEventArgs(node));
		}

		#endregion

		#region ILink

		/// <summary>
		/// Removes the specified parameter from the collection. This method
		/// enables linked controls to invalidate parameters in the current
		/// request's collection. If a node is being clicked, it's as if
		/// that node will be invalidated whereas its siblings will not.
		/// </summary>
		/// <param name="queryParams">The collection to modify.</param>
		/// <param name="param">The parameter to remove.</param>
		public override void FalsifyParam(IQueryParameters queryParams, QueryParam param)
		{
			LinkBehavior behavior = Behavior;
			// Radio behavior drops every value under the parameter name before re-adding it, so
			// only one survives. Other behaviors drop only the matching name and value pair.
			if(behavior==LinkBehavior.Radio)
			{
				queryParams.Remove(param.Name);
				queryParams.Add(param);
			}
			else
			{
				queryParams.Remove(param.Name, param.Value);
				queryParams.Add(param);
			}
		}

		#endregion

		#endregion

		#region Data PERSISTENCE

		#region XmlDataSource

		private string xmlDataSource = null;
		/// <summary>
		/// Gets or sets the location of the outline xml file that will be used
		/// to bind data to the hierarchy dynamically.
		/// </summary>
		/// <value>the outline xml file to use for data binding.</value>
		public string XmlDataSource
		{
			get
			{
				return xmlDataSource;
			}
			set
			{
				xmlDataSource = value;
				isDataBound = false;
			}
		}

		/// <summary>
		/// Performs the Control.Init phase for the link.
		/// </summary>
		protected override void OnControlInit(EventArgs e)
		{
			base.OnControlInit (e);

			// Monitor when the link is initialized so we can apply some postback retaining
			// data to its clientsidedataitems
			Control.NamingContainer.Init += new EventHandler(OnContainerInit);

			// Restore LinkClickEvent state if no control response has been received by the link
			if(EventModel == EventModel.Alternative)
				if(SelectedNode == null)
					if(DefaultNodeID != null)
						SelectedNode = RootNode.Nodes.Find(DefaultNodeID);
		}

		#endregion

		#region MergeDataItems

		/// <summary>
		/// Merges raw names into the specified list.
		/// </summary>
		/// <param name="items">The collection to merge the raw names into.</param>
		/// <param name="rawnames">The raw names to merge into the list.</param>
		protected static void MergeDataItems(StringCollection items, string rawnames)
		{
			if(items==null || rawnames==null || rawnames==string.Empty)
				return;

			string[] names = rawnames.Split(',');
			string name;
			foreach(string rawname in names)
			{
				name = rawname.Trim();
				if(name==string.Empty)
					continue;

				if(!items.Contains(name))
					items.Add(name);
			}
		}

		#endregion

		#region OnContainerInit

		/// <summary>
		/// Captures the OnInit event of its container page hook.
		/// </summary>
		/// <param name="sender">The container's page.</param>
		/// <param name="e">The event argument.</param>
		protected void OnContainerInit(object sender, EventArgs e)
		{
			// Build client and serializable data collections
			clientSideDataItems = new StringCollection();
			serializableDataItems = new StringCollection();
			MergeDataItems(clientSideDataItems, ClientSideData);
			MergeDataItems(serializableDataItems, SerializableData);

			// The XML outline is rebuilt on every GET request, when the event model is not
			// Alternative, or when view state is off. Otherwise the tree comes back from view
			// state, and binding again would add duplicate nodes.
			if( EventModel!=EventModel.Alternative ||
				HttpContext.Request.HttpMethod != "POST" ||
				!Origin.EnableViewState)
			{
				if (xmlDataSource!=null && xmlDataSource!=string.Empty)
				{
					XmlDocument doc = new XmlDocument();
					// Setting XmlResolver to null stops the outline file from pulling in external
					// DTDs or entities.
					doc.XmlResolver = null;
					string url;
						// The URL is resolved against the origin's naming container and stripped
						// of a cookieless session id before MapPath. If any step throws, the raw
						// XmlDataSource value is loaded as given.
						try
						{
							url = (Origin==null ? Control : Origin ).NamingContainer.ResolveUrl(xmlDataSource);
							if(HttpContext.Session!=null)
								if(HttpContext.Session.IsCookieless)
									url = SmartLinkUtils.CleanUrlFromSessionID(url);
							url = HttpContext.Server.MapPath(url);
						}
						catch
						{
							url = xmlDataSource;
						}
						doc.Load(url);
						DataSource = doc.DocumentElement;
						RootNode.DataItem = DataSource;
						Control.DataBind();
				}
			}
		}

		#endregion

		#region DataBind (Node)

		/// <summary>
		/// Binds a data source to the invoked server control
		/// and all its child controls.
		/// </summary>
		public virtual void DataBind()
		{
			// This loads XmlDataSource only when no DataSource was set explicitly. Here the path
			// is passed straight to XmlDocument.Load without URL resolution, unlike
			// OnContainerInit.
			if (DataSource==null && XmlDataSource!=null && XmlDataSource!=string.Empty)
			{
				XmlDocument doc = new XmlDocument();
				doc.XmlResolver = null;
				doc.Load(XmlDataSource);
				RootNode.DataItem = doc.DocumentElement;
				DataSource = doc.DocumentElement;
			}

			// OnNodeDataBound runs for the root only when it carries a data item, so the root can
			// take its QueryID and flags from the data as well.
			if(RootNode.DataItem!=null)
				OnNodeDataBound(RootNode);

			DataBind(RootNode, DataSource);

			// This is set after binding completes; assigning DataSource or XmlDataSource resets it
			// to false.
			isDataBound = true;

			// In the Alternative model the default node is applied right after binding, because
			// only now can Find locate nodes that came from data.
			if(EventModel==EventModel.Alternative)
				if (SelectedNode==null && DefaultNodeID!=null)
					SelectedNode = RootNode.Nodes.Find(DefaultNodeID);
		}

		/// <summary>
		/// Binds a data source to the invoked server control
		/// and all its child controls.
		/// </summary>
		/// <param name="parent">The node to whom the data binds.</param>
		/// <param name="source">The data source.</param>
		protected void DataBind(IHierarchicalLinkNode parent, object source)
		{
			if(source == null)
				return;
			else if (source is XmlNode)
				BindXml(parent, source as XmlNode);
			else if(source is DataSet)
				if(DataMember!=null)
					BindDataView(parent, ((DataSet)source).Tables[DataMember].DefaultView);
				else
					BindDataView(parent, ((DataSet)source).Tables[0].DefaultView);
			else if (source is DataTable)
				BindDataView(parent, ((DataTable)source).DefaultView);
			else if (source is DataView)
				BindDataView(parent, (DataView)source);
			else if (source is System.Collections.IEnumerable)
				BindEnumerable(parent, (System.Collections.IEnumerable)source);
			else 
				BindObject(parent, source);
		}

		/// <summary>
		/// Binds the specified XML node to the server control.
		/// </summary>
		/// <param name="parent">The node to whom the data binds.</param>
		/// <param name="xmlNode">The XML node to bind.</param>
		protected void BindXml(IHierarchicalLinkNode parent, XmlNode xmlNode)
		{
			IHierarchicalLinkNode node;
			// Only element children become nodes; text, comments and other XML node types are
			// skipped.
			foreach(XmlNode link in xmlNode.ChildNodes)
			{
				if(link.NodeType==XmlNodeType.Element)
				{
					node = parent.Nodes.Add();
					node.DataItem = link;

					// Call event methods
					OnNodeCreated(node);
					OnNodeDataBound(node);

					// When a delegate is set, children come from it instead of the element's own
					// XML children.
					if(GetChildrenDelegate != null)
						DataBind(node, GetChildrenDelegate(node.DataItem));
					else
						BindXml( node, link );
				}
			}
		}

		/// <summary>
		/// Retrieves the rows for the node from all rows in the data view.
		/// </summary>
		/// <param name="keys">The keys dictionary.</param>
		/// <param name="node">The node for which to retrieve the data view rows.</param>
		private void LookupChildsOnBindDataView(HybridDictionary keys, IHierarchicalLinkNode node)
		{
			// The dictionary holds two kinds of value per key. An ArrayList holds rows that
			// arrived before their parent node existed, and a node holds an already-created
			// parent. Replacing the list with the node lets later rows attach directly.
			ArrayList childs = keys[node.QueryID] as ArrayList;
			keys[node.QueryID] = node; // make reference

            if (childs != null)
			{
				IHierarchicalLinkNode child;
				foreach(DataRowView drv in childs)
				{
					child = node.Nodes.Add();
					child.DataItem = drv;

					// Call event methods
					OnNodeCreated(child);
					OnNodeDataBound(child);

					// Recursion is needed because a pending child can itself have pending children
					// queued under its own id.
					LookupChildsOnBindDataView(keys, child);
				}
			}
		}

		/// <summary>
		/// Binds the specified data view to the server control.
		/// </summary>
		/// <param name="parent">The node to whom the data binds.</param>
		/// <param name="dataView">The data view to bind.</param>
		/// <remarks>This method assumes the table works like a hierarchical table.
		/// This means it assumes that the DataKeyField references the primary key in the
		/// table, while the DataParentKeyField references one of the table's primary key.
		/// This means all nodes in the table can be linked regardless of how big the tables
		/// is. The complexity of this method is higher than linear, and it has the best performance if
		/// the table's primary key is the same as the DataKeyField.</remarks>
		protected void BindDataView(IHierarchicalLinkNode parent, DataView dataView)
		{
			// Once GetChildrenDelegate is set it decides the hierarchy and DataKeyField and
			// DataParentKeyField are ignored for structure. Without both key fields the view is
			// bound as a flat list.
			if(GetChildrenDelegate == null)
			{
				if(DataKeyField != null)
				{
					if(DataParentKeyField != null)
					{
						// We assume the table works like a hierarchical table.
						// This means we assume that the dataKeyField references the primary key
						// in the table, while the parentDataKeyField references one
						// of the table's primary key. This means all nodes in the table
						// can be linked regardless of how big the tables is.

						// The complexity of this method is higher than linear, and it has
						// the best performance if the table's primary key is the same as
						// the dataKeyField.

						HybridDictionary dic = new HybridDictionary();
						// Rows whose parent key equals the root's QueryID, or is empty, null or
						// DBNull when the root has no id, become top-level nodes under parent.
						string parentRootKey = string.Empty;
						if(RootNode.IsQueryIDDefined)
							if(RootNode.QueryID != null)
								parentRootKey = RootNode.QueryID;

						foreach(DataRowView drv in dataView)
						{
							string thisQueryID = drv[DataKeyField].ToString();
							string thisParentQueryID = string.Empty;
							object tmpParentQueryID = drv[DataParentKeyField];
							IHierarchicalLinkNode childnode = null;
							// A DBNull or null parent key becomes an empty string, so such rows
							// count as top-level only when parentRootKey is also empty.
							if (tmpParentQueryID != DBNull.Value && tmpParentQueryID != null)
								thisParentQueryID = tmpParentQueryID.ToString();
							
							// Check if queried node is ROOT node
							if(thisParentQueryID == parentRootKey)
							{
								childnode = parent.Nodes.Add();
							}
							else // Else lookup whether the child has been created and map it to dictionary if not
							{
								// If the parent node already exists the row is attached at once.
								// Otherwise the row is queued under the parent key until that
								// parent is bound, which lets rows arrive in any order. Rows whose
								// parent never appears are silently left unbound.
								object tmp = dic[thisParentQueryID];
								if(tmp is IHierarchicalLinkNode)
								{
									childnode = ((IHierarchicalLinkNode)tmp).Nodes.Add();
								}
								else
								{
									if(tmp == null)
										dic[thisParentQueryID] = new ArrayList();
									((ArrayList)dic[thisParentQueryID]).Add(drv);
								}
							}

							// Set child node if either non root node or
							// previously mapped node exists
							if(childnode != null)
							{
								childnode.DataItem = drv;

								// Call event method
								OnNodeCreated(childnode);
								OnNodeDataBound(childnode);

								// The new node's QueryID, set in OnNodeDataBound from
								// DataKeyField, is the key used to look up queued children, so
								// that call must run before this lookup.
								LookupChildsOnBindDataView(dic, childnode);
							}
						}
					}
					else
					{
						IHierarchicalLinkNode node;
						foreach(DataRowView drv in dataView)
						{
							node = parent.Nodes.Add();
							node.DataItem = drv;

							// Call event method
							OnNodeCreated(node);
							OnNodeDataBound(node);
						}
					}
				}
				else
				{
					IHierarchicalLinkNode node;
					foreach(DataRowView drv in dataView)
					{
						node = parent.Nodes.Add();
						node.DataItem = drv;

						// Call event method
						OnNodeCreated(node);
						OnNodeDataBound(node);
					}
				}
			}
			else
			{
				IHierarchicalLinkNode node;
				foreach(DataRowView dr in dataView)
				{
					node = parent.Nodes.Add();
					node.DataItem = dr;

					// Call event method
					OnNodeCreated(node);
					OnNodeDataBound(node);

					DataBind(node, GetChildrenDelegate(node.DataItem));
				}
			}
		}

		/// <summary>
		/// Binds the specified enumeration to the server control.
		/// </summary>
		/// <param name="parent">The node to whom the data binds.</param>
		/// <param name="enumerable">The enumeration to bind.</param>
		protected void BindEnumerable(IHierarchicalLinkNode parent, System.Collections.IEnumerable enumerable)
		{
			foreach(object obj in enumerable)
				BindObject(parent, obj);
		}

		/// <summary>
		/// Binds the specified data object to the server control.
		/// </summary>
		/// <param name="parent">The node to whom the data binds.</param>
		/// <param name="dataObject">The data object to bind.</param>
		protected void BindObject(IHierarchicalLinkNode parent, object dataObject)
		{
			IHierarchicalLinkNode node = parent.Nodes.Add();
			node.DataItem = dataObject;

			// Call event methods
			OnNodeCreated(node);
			OnNodeDataBound(node);

			// Without a delegate, objects bound from a list or single object are leaves.
			if(GetChildrenDelegate != null)
				DataBind(node, GetChildrenDelegate(dataObject));
		}

		/// <summary>
		/// Event that is fired every time a node is being data bound.
		/// </summary>
		/// <param name="node">The data bound node.</param>
		protected virtual void OnNodeDataBound(IHierarchicalLinkNode node)
		{
			// DataKeyField part
			if(DataKeyField != null && DataKeyField != string.Empty)
			{
				// setup name
				object tmp = node.GetValue(DataKeyField, null, false);
				// Each mapped field is applied only when the data item supplies a non-null,
				// non-DBNull value, so missing fields keep the node's existing setting.
				if(tmp != null)
					if(tmp != DBNull.Value)
						node.QueryID = tmp.ToString();
			}

			// TargetField
			if(TargetField != null && TargetField != string.Empty)
			{
				object target = node.GetValue(TargetField, null, false);
				if(target != null)
					if(target != DBNull.Value)
						node.Target = target.ToString();
			}

			// CustomTypeField
			if(CustomTypeField != null && CustomTypeField != string.Empty)
			{
				object custom = node.GetValue(CustomTypeField, null, false);
				if(custom != null)
					if(custom != DBNull.Value)
						node.CustomType = custom.ToString();
			}

			// VisibleField
			if(VisibleField != null && VisibleField != string.Empty)
			{
				object visible = node.GetValue(VisibleField, null, false);
				if(visible != null)
					if(visible != DBNull.Value)
						node.Visible = SmartLinkUtils.ToBoolean(visible);
			}

			// DisabledField
			if(DisabledField != null && DisabledField != string.Empty)
			{
				object disabled = node.GetValue(DisabledField, null, false);
				if(disabled != null)
					if(disabled != DBNull.Value)
						node.Disabled = SmartLinkUtils.ToBoolean(disabled);
			}

			// NonSelectableField
			if(NonSelectableField != null && NonSelectableField != string.Empty)
			{
				object tmp = node.GetValue(NonSelectableField, null, false);
				if(tmp != null)
					if(tmp != DBNull.Value)
						node.NonSelectable = SmartLinkUtils.ToBoolean(tmp);
			}

			// EnablePostBackField
			if(EnablePostBackField != null && EnablePostBackField != string.Empty)
			{
				object tmp = node.GetValue(EnablePostBackField, null, false);
				if(tmp != null)
					if(tmp != DBNull.Value)
						node.EnablePostBack = SmartLinkUtils.ToBoolean(tmp);
			}

			// Dispatch FireNodeDataBound() to the associated event of the hierarchical link object
			FireNodeDataBound(node);
		}

		#endregion

		#region DataSource

		private object dataSource = null;
		/// <summary>
		/// Gets or sets the source of the data binding applied hierarchically.
		/// </summary>
		/// <value>The data binding source.</value>
		 public object DataSource
		{
			get
			{
				return dataSource;
			}
			set
			{
				dataSource = value;
				isDataBound = false;
			}
		}

		#endregion

		#region DataMember

		private string dataMember = null;
		/// <summary>
		/// Gets or sets the name of the member that is bound to the hierarchical links.
		/// </summary>
		public string DataMember
		{
			get
			{
				return dataMember;
			}
			set
			{
				dataMember = value;
			}
		}

		#endregion

		#region DataKeyField

		private string dataKeyField = null;
		/// <summary>
		/// Gets or sets the key field in the data source that is used to
		/// identify the links uniquely.
		/// </summary>
		public string DataKeyField
		{
			get
			{
				return dataKeyField;
			}
			set
			{
				dataKeyField = value;
			}
		}

		#endregion

		#region DataParentKeyField

		private string dataParentKeyField = null;
		/// <summary>
		/// Gets or sets the field describing parent child relationships
		/// in the data source that is used to identify and bind nested
		/// links hierarchically.
		/// </summary>
		public string DataParentKeyField
		{
			get
			{
				return dataParentKeyField;
			}
			set
			{
				dataParentKeyField = value;
			}
		}

		#endregion

		#region GetChildrenDelegate

		private GetChildren getChildrenDelegate = null;
		/// <summary>
		/// Is called when a node is being binded and there is no implicit
		/// relationship between the parent and child nodes.
		/// </summary>
		public GetChildren GetChildrenDelegate
		{
			get
			{
				return getChildrenDelegate;
			}
			set
			{
				getChildrenDelegate = value;
			}
		}

		#endregion

		#region DataItem

		/// <summary>
		/// Gets the data item for the root node.
		/// </summary>
		/// <value>The data item associated with the root node.</value>
		public object DataItem
		{
			get
			{
				return RootNode.DataItem;
			}
			set
			{
				RootNode.DataItem = value;
			}
		}

        #endregion

        #region GetNextQueryID

        #endregion

        private int currentQueryID = 0;

        /// <summary>
        /// Gets the next QueryID.
        /// </summary>
        /// <returns>The next URL query index.</returns>
        public string GetNextQueryID()
        {
            // Ids are sequential per core instance, starting at "1", and the counter is not kept
            // in view state.
            return (++currentQueryID).ToString();
        }

		#endregion

		#region HierarchicalLink-Specific

		#region Construction

		private CreateHierarchicalLinkNodeDelegate nodeFactory;
		/// <summary>
		/// Initializes a new instance of the <see cref="HierarchicalLinkCore"/> class.
		/// </summary>
		/// <param name="httpContext">The HTTP context of the current request.</param>
		/// <param name="control">The control that owns the link core.</param>
		/// <param name="link">The hierarchical link served by the core.</param>
		/// <param name="nodeFactory">The delegate that creates the nodes.</param>
		public HierarchicalLinkCore(System.Web.HttpContext httpContext, System.Web.UI.Control control, IHierarchicalLink link, CreateHierarchicalLinkNodeDelegate nodeFactory) : base(httpContext, control, link)
		{
			this.nodeFactory = nodeFactory;
		}

		/// <summary>
		/// Gets the delegate that creates the nodes of the hierarchical link.
		/// </summary>
		public CreateHierarchicalLinkNodeDelegate NodeFactory
		{
			get
			{
				return nodeFactory;
			}
		}

		#endregion

		#region RootNode

		private IHierarchicalLinkNode rootNode;
		/// <summary>
		/// Gets the root node of the hierarchical link, creating it on first use.
		/// </summary>
		public IHierarchicalLinkNode RootNode
		{
			get
			{
				// The root node is created lazily through the factory with a null parent, so it
				// exists on first access even before data binding.
				if(rootNode == null)
					rootNode = CreateRootNode();
				return rootNode;
			}
		}

		/// <summary>
		/// Determines whether the specified node is a child of the root node.
		/// </summary>
		/// <param name="node">The node to test.</param>
		/// <returns><see langword="true"/> if the node is a child; otherwise, <see langword="false"/>.</returns>
		public bool IsChild(IHierarchicalLinkNode node)
		{
			return RootNode.IsChild(node);
		}

		/// <summary>
		/// Creates the root node by means of the node factory.
		/// </summary>
		/// <returns>The new root node.</returns>
		protected virtual IHierarchicalLinkNode CreateRootNode()
		{
			return NodeFactory(null);
		}

		/// <summary>
		/// Gets the child nodes of the root node.
		/// </summary>
		public IHierarchicalLinkNodes Nodes
		{
			get
			{
				return RootNode.Nodes;
			}
		}

		#endregion

		#region EnableRootNode

		private bool enableRootNode = false;
		/// <summary>
		/// Gets or sets a whether to activate the very first (not the ROOT)
		/// node of the tree as a respectful node in order to make a selection.
		/// </summary>
		/// <value>
		/// <see langword="true"/> to process root node; otherwise, <see langword="false"/>
		/// </value>
		public bool EnableRootNode
		{
			get
			{
				return enableRootNode;
			}
			set
			{
				enableRootNode = value;
			}
		}

		#endregion

		#region SelectedNode

		private IHierarchicalLinkNode activeNode = null;
		/// <summary>
		/// Gets or sets the SelectedNode property.
		/// </summary>
		public IHierarchicalLinkNode SelectedNode
		{
			get
			{
				return activeNode;
			}
			set
			{
				activeNode = value;
			}
		}

		#endregion

		#region FindNode (Internal Protected Helper)

		/// <summary>
		/// Resolves the specified node from the node tree and
		/// returns the reference to the node object.
		/// </summary>
		/// <param name="nodeid">The node's id.</param>
		/// <returns>The node that's being searched,
		/// or <see langword="null"/> if the node has not been found.</returns>
		protected virtual IHierarchicalLinkNode FindNode(string nodeid)
		{
			// Check if this instance enables a root node for ROOT node.
			if( EnableRootNode && RootNode.QueryID == nodeid )
				return RootNode;

			// Find the node in the node tree
			return RootNode.Nodes.Find( nodeid );
		}

		#endregion

		#region StateString

		private string receivedStateAttributes = null;
		/// <summary>
		/// Gets the integral state of the linkcore object as a
		/// state string suitable for use in the query string.
		/// </summary>
		/// <value>returns the state attributes found on the requesting client.</value>
		protected string ReceivedStateAttributes
		{
			get
			{
				return receivedStateAttributes;
			}
		}

		private string stateString = null;
		/// <summary>
		/// Gets the integral state of the link core object as a
		/// state string suitable for use in the query string.
		/// </summary>
		/// <value>returns the state attributes to transmit on the client.</value>
		public virtual string StateString
		{
			get
			{
				// The string is computed once and cached. It carries a leading '+' when received
				// attributes exist and is empty otherwise.
				if(stateString == null)		// Cache it
					stateString = (receivedStateAttributes != null ? "+" + receivedStateAttributes :  "");
				return stateString;
			}
		}

		#endregion

		#region FindNode (Request Processing)

		/// <summary>
		/// Parses the attribute string and maps the proper node.
		/// </summary>
		/// <param name="attribute">The query attribute string to parse.</param>
		/// <returns>The selected node, or <see langword="null"/> if the attribute
		/// could not be mapped to a valid node.</returns>
		/// <example>The following attribute is for a Node with a parent:
		/// "10,20,30.40,45"</example>
		/// <remarks>Attributes must be provided in state string format. This
		/// is the reason why whenever an attribute is going to be floated
		/// by the <see cref="LinkControl"/> object, a '+' sign is being injected
		/// by the framework.</remarks>
		protected virtual IHierarchicalLinkNode ProcessQueryParamAttribute(string attribute)
		{
			// HTTP Server Control Framework sometimes unifies the query
			// string attribute caused by the possibility of multiple hierarchical links
			// floating the same query parameter.
			if(attribute != null)
				if(attribute.Length > 0)
					if(attribute[0] == '+')
						attribute = attribute.Substring(1);

			if(EnableRootNode)
				if(RootNode.QueryID == attribute)
					return RootNode;

			return FindNode( attribute );
		}
		#endregion

		#region FireServerEvent (Request Processing)

		/// <summary>
		/// Sets the node as selected and fires its server click method
		/// whenever the query parameter is hit.
		/// </summary>
		public override bool FireServerEvent(EventArgs e)
		{
			// Re-entrancy guard: linked cores can fire each other, so a nested call returns true
			// at once instead of looping. The flag is cleared on both the normal and the exception
			// path, so a throw never leaves the core locked.
			if(InFireLoop)		// Avoid circular dependencies between instances
				return true;

			InFireLoop = true;
			try
			{
				// Request event recieved
				LinkClickEventArgs ev = (LinkClickEventArgs)e;
				IHierarchicalLinkNode node;
				// Handle nested link cores in pagelets
				if(Container!=RootContext)
					node = ProcessQueryParamAttribute(ev.QueryParam.Attribute);
				else
					node = ProcessQueryParamAttribute(ev.QueryParam.Value);

				// Activate the proper mode of operation
				// In this mode the node is only allowed execute
				// if its security permissions allow and
				// if it's not disabled
				if(node != null)
					if(node.Disabled)
						node = null;
					else if(EnableSecurity)
						try
						{
							node.Demand();
						}
						catch (Exception ex)
						{
							FirePermissionDenied(node, ex);
							node = null;
						}

				// Node found
				if(node != null)
					SelectedNode = node;		// hook up node
				
				// Invoke the linked events
				if(node != null)
				{
					// Events fire in a fixed order: the core's ServerClick, then the element, then
					// the selected node. A handler may clear SelectedNode, which is why it is
					// checked again before the node's own event.
					LinkEventArgs ee = new LinkEventArgs(SelectedNode, e);
					FireServerClick(ee);
					Element.FireServerEvent(ee);
					if(SelectedNode != null)
						SelectedNode.FireServerEvent(e);
				}

				// MANDATORY STEP for switching link states
				// Alternative event model, restore event if request has been serviced
				if(EventModel == EventModel.Alternative)
				{
					// A selection has been made
					if(node != null)
					{
						// Check behavior toggles the selected flag on each click, while every
						// other behavior sets it to true.
						if(Behavior == LinkBehavior.Check)	// case for checkbox behavior
							Selected = !Selected;
						else
							Selected = true;
					}

					// Unless PassThrough is set, the handled parameter is removed from the request
					// URI so it is not processed again. Radio behavior removes every value under
					// the name, and other behaviors in a nested container remove only this exact
					// parameter.
					if(ev!=null)
						if(!PassThrough)
						{
							if(Behavior != LinkBehavior.Radio)
							{
								if(Container!=RootContext)
									RootContext.RequestUri.QueryParams.Remove(ev.QueryParam);
								else
									RootContext.RequestUri.QueryParams.Remove(ev.QueryParam.Name);
							}
							else
								RootContext.RequestUri.QueryParams.Remove(ev.QueryParam.Name);
						}
				}

				// content control
				if(node != null)
					if(node.IsContentLinked)
						if(ContentContainerControl != null)
						{
							// Asynchronous mode replaces the container's content with the node's
							// control and then notifies the container. Every other mode only
							// raises ContentLinked, because visibility mode has already added the
							// controls during prelinking.
							if(ContentLinkingMode == ContentLinkingMode.Asynchronous)
							{
								ContentContainerControl.Controls.Clear();
								ContentContainerControl.Controls.Add(node.ContentControl);							
								Container.OnChildControlLoaded(node.ContentControl, false);
							}
							FireContentLinked(Control, node, node.ContentControl);
						}
		}
			catch 
			{
				InFireLoop = false;
				throw;
			}

			InFireLoop = false;
			// Returning false ends propagation of this event to other handlers.
			return false;		// Do not continue this event
		}
		#endregion

		#endregion
	}
}
