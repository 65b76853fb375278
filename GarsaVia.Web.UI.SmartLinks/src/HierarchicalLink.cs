namespace GarsaVia.Web.UI.SmartLinks
{

	using System;
	using System.Web.UI;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Collections.Specialized;

	/// <summary>
	/// Base class for all hierarchical links
	/// </summary>
	[TemplateType(typeof(IHierarchicalLink))]
    public abstract class HierarchicalLink : SmartLinkBase, IHierarchicalLink
	{
        /// <summary>
        /// Container class for HierarchicalLink template. This class encapsulates a massive inlining
        /// of the property retrieval code.
        /// </summary>
        public class NodeTemplateContainer : SmartLinkTemplateContainer, INodeTemplateContainer
        {            
            // Private Fields
            private IHierarchicalLinkNode node;
            /// <summary>
            /// Fetched once when the container is built, so Eval always transforms values with the
            /// core the node's control had at that moment.
            /// </summary>
            private IHierarchicalLinkCore core;

            /// <summary>
            /// Gets the matching URL for the given node - as if a standard smart link
            /// had been rendered for it.
            /// </summary>
            public string HRef
            {
                get { return node.HRef; }
            }

            /// <summary>
            /// Constructor
            /// </summary>
            /// <param name="node">The node whose properties we're serving.</param>
            public NodeTemplateContainer(IHierarchicalLinkNode node) : base(node.Owner)
            {
                this.node = node;
                // Throws at construction if the node's control does not implement IControl or its
                // core is not an IHierarchicalLinkCore, so a mismatched node fails here rather
                // than later inside a template expression.
                this.core = (IHierarchicalLinkCore)((IControl)node.Control).Core;
            }

            /// <summary>
            /// Evals the specified property, searching parent nodes and throwing if it is not found.
            /// </summary>
            /// <param name="name">The item to get.</param>
            /// <returns>The fetched item.</returns>
            public override object Eval(string name)
            {
                // Template expressions take the strict path: a name not found on this node or any
                // parent raises an ArgumentException, not a null.
                return this.Eval(name, true, true);
            }

            /// <summary>
            /// Evals the given name.
            /// </summary>
            /// <param name="name">The name.</param>
            /// <param name="searchParents">if set to <c>true</c> [search parents].</param>
            /// <param name="throwException">if set to <c>true</c> [throw exception].</param>
            /// <returns>Value for the property</returns>
            protected virtual object Eval(string name, bool searchParents, bool throwException)
            {
                IHierarchicalLinkNode node = this.Node;
                IEvalCache nodeCache = node as IEvalCache;
                // The node itself must implement IEvalCache; a node that does not makes this line
                // throw a NullReferenceException.
                object result = nodeCache[name];

                // A cached null cannot be told apart from a miss, so names whose value is null are
                // looked up and transformed again on every call.
                if (result != null)
                {
                    return result;
                }

                // go get it
                if (!node.Eval(name, ref result, searchParents))
                {
                    // if we still haven't found it, then bail!
                    if (throwException)
                    {
                        // Raised only when throwException is set; otherwise a missing name falls
                        // through with result still null, and that null is transformed and cached
                        // like any found value.
                        throw new System.ArgumentException("Item \"" + name + "\" not found for node with QueryID " + this.Node.QueryID + ".");
                    }
                }

                // The relative-value transform runs once per name per node, before caching, so a
                // cached value is already transformed and the node's DataBoundUrlRoot is applied
                // only on the first lookup.
                result = this.Core.TransformRelativeValue(name, result, this.Node.DataBoundUrlRoot);
                
                // cache it!
                nodeCache[name] = result;
                return result;
            }

            /// <summary>
            /// Gets the node whose properties this container is serving.
            /// </summary>
            /// <value>The node.</value>
            protected IHierarchicalLinkNode Node
            {
                get { return this.node; }
            }

            /// <summary>
            /// Gets the core that's currently being used by this container's parent (typically, a HierarchicalLink).
            /// </summary>
            /// <value>The core.</value>
            protected IHierarchicalLinkCore Core
            {
                get { return this.core; }
            }            
        }

        /// <summary>
        /// Template container for the current node
        /// </summary>
        public interface INodeTemplateContainer : System.Web.UI.INamingContainer
        {
            object Eval(string name);
            string HRef { get;}
        }

        // Public Members

        /// <summary>
        /// Gets or sets if the linker will use the named RootNode - Available on hierarchical linkers only.
        /// </summary>
        public abstract bool EnableRootNode
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the fields interchangeability.
        /// </summary>
        /// <value>The fields interchangeability.</value>
        [Browsable (false),
        DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
        public StringDictionary FieldsInterchangeability
        {
            // Returns the core's dictionary itself, so callers edit the mapping in place rather
            // than through a setter.
            get { return this.HierarchicalLinkCore.FieldsInterchangeability; }
        }

        /// <summary>
        /// Hierarchical Linkers can hide branches with no children as a result of filtering
        /// </summary>
		[DefaultValue(true)]
		[Category("Behavior")]
		[Browsable (true)]
		public bool HideEmptyBranches
		{
			// The unboxing cast throws if the core holds no value for this key; the design-time
			// defaults below supply one in the designer only.
			get { return (bool)GetCoreValue ("HideEmptyBranches"); }
			set { SetCoreValue ("HideEmptyBranches", value);}
		}

        /// <summary>
        /// Gets or sets the disabled elements type.
        /// User in the decision making for defining the implicit way of disabling links/elements.
        /// Should scope between Disabled/HyperLink/Label.
        /// </summary>
        /// <value>The type of the disabled elements.</value>
        [DefaultValue ("Disabled")]
        [Browsable (false)]
        public string DisabledType
        {
            get { return (string) GetCoreValue ("DisabledType"); }
            set { SetCoreValue ("DisabledType", value); }
        }

        /// <summary>
        /// Restores the selected node and its state data from the posted values.
        /// </summary>
        /// <param name="postDataKey">The key of the posted value.</param>
        /// <param name="postCollection">The posted values.</param>
        /// <returns>The result of loading the state data, or false if there is none.</returns>
        protected override bool OnLoadPostData(string postDataKey, System.Collections.Specialized.NameValueCollection postCollection)
        {
            // Reading the posted value by the control's key; a missing key and an empty value are
            // both treated as no post data.
            string postData = postCollection[postDataKey];
            
            // empty string case
            if (postData == null || postData == string.Empty)
            {
                return false;
            }

            // Post data has the form "queryId;state", for example "n12;a+b" selects node n12 and
            // passes the state values "a" and "b".
            string[] commandValues = postData.Split(new char[] {';'});                
            
            // the first portion of the command is the NODE QUERYID
            if (EnableRootNode && RootNode.QueryID == commandValues[0])
            {
                SelectedNode = RootNode;
            }
            else
            {
                // If no node matches, SelectedNode becomes whatever Find returns for an unknown
                // id, so a stale post can clear the selection.
                SelectedNode = RootNode.Nodes.Find(commandValues[0]);
            }

            // The selection is applied before this check, so a value with no ';' or with more than
            // one still changes SelectedNode but loads no state data.
            if (commandValues.Length != 2)
            {
                return false;
            }

            // An empty state part still produces a one-element array holding the empty string.
            return OnLoadStateData (commandValues[1].Split (new char[] {'+'}));
        }

        /// <summary>
        /// Hook for subclasses that keep per-node state in the post data; the base keeps none and
        /// reports no change.
        /// </summary>
        protected virtual bool OnLoadStateData (string[] values)
        {
            return false;
        }

        /// <summary>
        /// The event argument is a bare node QueryID, resolved the same way as in OnLoadPostData.
        /// </summary>
        protected override void OnRaisePostBackEvent(string eventArgument)
        {
            IHierarchicalLinkNode node = null;

            if (EnableRootNode && RootNode.QueryID == eventArgument)
            {
                node = RootNode;
            }
            else
            {
                node = RootNode.Nodes.Find(eventArgument);
            }

            if (node == null)
            {
                // Unknown or stale ids are dropped quietly, so no click event is raised for a node
                // that is no longer in the tree.
                return;
            }

            // The clicked node's QueryID is passed as both query values, tagged with this link's
            // own QueryID.
            HierarchicalLinkCore.FireServerEvent (new LinkClickEventArgs ( new QueryParam(QueryID, node.QueryID, node.QueryID) ));
        }

        /// <summary>
        /// Gets/sets the field to use for determining if an item is enabled - Available on Data Bound Linkers only.
        /// </summary>
        [Category("Field Mappings")]
        public string EnablePostBackField
        {
            get { return (string) GetCoreValue ("EnablePostBackField"); }
            set { SetCoreValue ("EnablePostBackField", value); }
        }

        #region Backend methods for the hierarchical linker

        /// <summary>
        /// Gets or sets the custom type field to use for outputting a custom type on the client - Available on Data Bound Linkers only.
        /// </summary>
        [Category ("Field Mappings")]
        public string CustomTypeField
        {
            
            get { return (string) GetCoreValue ("CustomTypeField");}            
            set { SetCoreValue ("CustomTypeField", value); }
        }

        /// <summary>
        /// Gets or sets the Disabled field.
        /// </summary>
        /// <value>The Disabled field.</value>
        [Category ("Field Mappings")]
        public string DisabledField
        {            
            get { return (string) GetCoreValue ("DisabledField"); }
            set { SetCoreValue ("DisabledField", value); }
        }

        /// <summary> 
        /// gets/sets the field to use for determining if an item is non-selectable - Available on Data Bound Linkers only.
        /// </summary>
        /// <value>The non selectable field.</value>
        [Category("Field Mappings")]
        public string NonSelectableField
        {
            get { return (string) GetCoreValue ("NonSelectableField"); }
            set { SetCoreValue ("NonSelectableField", value); }
        }

        /// <summary>
        /// Gets or sets the max depth.
        /// </summary>
        /// <value>The max depth - a value less than zero denotes no max depth.</value>
        [DefaultValue(-1)]
		[Category ("Behavior")]
        public int MaxDepth
        {
            get { return (int) GetCoreValue ("MaxDepth"); }
            set { SetCoreValue ("MaxDepth", value); }
        }

        /// <summary>
        /// Gets or sets the serializable data - Used for saving the object to HTML.
        /// </summary>
        /// <value>The serializable data.</value>
        [Category("Data")]
        [DefaultValue(null)]
        [Browsable(true)]
        public string SerializableData
        {
            get 
            {
                object value = GetCoreValue ("SerializableData");

                if (value != null)
                {
                    return (string)value;
                }

                return null;
            }            
            set { SetCoreValue ("SerializableData", value); }
        }

        /// <summary>
        /// Gets or sets the serializable data items - Identity comparison to SerializableData should be used to determine SerializableData valididty.
        /// </summary>
        /// <value>The serializable data items.</value>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public StringCollection SerializableDataItems
        {
            get { return this.HierarchicalLinkCore.SerializableDataItems; }
        }

        /// <summary>
        /// Gets or sets the client side data - Used for saving the object to HTML - Client Side.
        /// </summary>
        /// <value>The client side data.</value>
        [DefaultValue(null)]
		[Browsable(true)]
		[Category ("Client Side")]
        public string ClientSideData
        {
            get 
            {
                object value = GetCoreValue ("ClientSideData");

                if (value != null)
                {
                    return (string)value;
                }

                return null;
            }            
            set { SetCoreValue ("ClientSideData", value); }
        }

        /// <summary>
        /// Gets or sets the client side data items - Identity comparison to ClientSideData is used to determine ClientSideData validity.
        /// </summary>
        /// <value>The client side data items.</value>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public StringCollection ClientSideDataItems
        {
            get { return this.HierarchicalLinkCore.ClientSideDataItems; }
        }

        /// <summary>
        /// Gets the default values to use for missing fields.
        /// </summary>
        /// <value>The default values.</value>
        [DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
        [Browsable (false)]
        public NameValueCollection DefaultValues
        {
            get { return this.HierarchicalLinkCore.DefaultValues; }
        }

        #endregion


        /// <summary>
        /// Initializes this SmartLink instance with given core instance.
        /// </summary>
        /// <param name="coreInstance">Core SmartLink implementation for this smartlink</param>
        public override void InitCore(ISmartLinkCore coreInstance)
        {
            // Guard so repeated initialisation does not attach the core's node events a second
            // time and raise each event twice.
            if (CoreInitialized)
            {
                return;
            }

            base.InitCore (coreInstance);

            // Node events are not wired while the control is sited in a designer, so user handlers
            // never run at design time.
            if (Site == null || !Site.DesignMode)
            {
                IHierarchicalLink myCore = (IHierarchicalLink)Core;
                myCore.NodeCreated += new HierarchicalLinkNodeEventHandler (this.OnNodeCreated);
                myCore.NodeDataBound += new HierarchicalLinkNodeEventHandler (this.OnNodeDataBound);
            }
        }


		/// <summary>
		/// Forwards the core's NodeCreated event to the subscribers of this link.
		/// </summary>
		/// <param name="sender">The core that raised the event.</param>
		/// <param name="e">The node event arguments.</param>
		private void OnNodeCreated (object sender, HierarchicalLinkNodeEventArgs e)
		{
		    // Events are re-raised with this link as sender, so subscribers never see the core as
		    // sender.
		    if (NodeCreated != null)
		    {
		        NodeCreated(this, e);
		    }
		}

        /// <summary>
        /// Forwards the core's NodeDataBound event to the subscribers of this link.
        /// </summary>
        /// <param name="sender">The core that raised the event.</param>
        /// <param name="e">The node event arguments.</param>
        private void OnNodeDataBound (object sender, HierarchicalLinkNodeEventArgs e)
        {
            if (NodeDataBound != null)
            {
                NodeDataBound (this, e);
            }
        }
        
        /// <summary>
        /// Gets or sets if the object should be the default
        /// </summary>
        [DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden),
        Browsable (false)]
        public override bool Default
        {
			get { return base.Default; }
			set { base.Default = value; }
        }


        /// <summary>
        /// Initializeds the design time property bag.
        /// </summary>
        /// <param name="bag">The bag.</param>
        protected override void InitializedDesignTimePropertyBag(PropertyBag bag)
        {
            base.InitializedDesignTimePropertyBag (bag);

            SetDefaultDesignTimeValue("EnableBranchNodes", true);
            SetDefaultDesignTimeValue("SelectionStateMode", SelectionStateMode.Path);
            // -1 means no depth limit, matching the MaxDepth default attribute.
            SetDefaultDesignTimeValue("MaxDepth", -1);
            SetDefaultDesignTimeValue("DisabledType", "Disabled");
            SetDefaultDesignTimeValue("HideEmptyBranches", true);
        }

        #region Properties from IHierarchicalLink

        /// <summary>
        /// Protected property to get to the Hierarchical specific core functionality
        /// </summary>
        protected IHierarchicalLinkCore HierarchicalLinkCore
        {
            // Null when the core is not hierarchical or not yet initialised; the getters below
            // check for that, but the setters dereference it directly.
            get { return Core as IHierarchicalLinkCore; }
        }

        /// <summary>
        /// Gets/sets the VirtualRoot node for the current tree - can be accessed before DataBind
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable (false)]
		public IHierarchicalLinkNode VirtualRoot
        {
            get 
            { 
                if (HierarchicalLinkCore == null)
                {
                    return null;
                }

                return HierarchicalLinkCore.VirtualRoot;
            }
			set 
			{
				// Throws a NullReferenceException if set before InitCore has supplied a
				// hierarchical core.
				HierarchicalLinkCore.VirtualRoot = value;
			}
        }


        /// <summary>
        /// Called by the designer's serializer: SelectionStateMode is written out only when a value
        /// has been explicitly stored.
        /// </summary>
        internal bool ShouldSerializeSelectionStateMode()
        {
            return (GetCoreValue("SelectionStateMode") != null);
        }


		/// <summary>
		/// The way in wich smartlink saves the selected state of the nodes
		/// </summary>
		[Category ("Appearance"),
		Browsable (false)]
		public SelectionStateMode SelectionStateMode
		{
			get 
			{
                object value = GetCoreValue("SelectionStateMode");

                if (value == null)
                {
                    // With no stored value, Path is reported, the same default the designer sets.
                    return SelectionStateMode.Path;
                }

                return (SelectionStateMode) value;
			}
            set
            {
                SetCoreValue("SelectionStateMode", value);
            }
		}

        /// <summary>
        /// Gets/sets the field to use for determining target window - Available on Data Bound Linkers only.
        /// </summary>
        /// <value>The target field.</value>
        [Category ("Field Mappings")]
        public string TargetField
        {
            get { return (string) GetCoreValue ("TargetField"); }
            set { SetCoreValue ("TargetField", value); }
        }

		/// <summary>
		/// Indicates that branch nodes are selectable and not allow to node selection.
		/// </summary>
		[Category ("Behavior"),
		DefaultValue (true)]
		public bool EnableBranchNodes
		{
			get { return (bool) GetCoreValue ("EnableBranchNodes"); }
			set { SetCoreValue ("EnableBranchNodes", value);}
		}

	
        /// <summary>
        /// Gets/sets the image fields to pre-load into the browser cache.
        /// Separate with a comma if pre-loading multiple fields.
        /// </summary>
        /// <value>The pre load image fields.</value>
        [Category ("Data")]
        public string PreLoadImageFields
        {
            get { return (string)GetCoreValue ("PreLoadImageFields"); }
            set { SetCoreValue ("PreLoadImageFields", value); }
        }

        /// <summary>
        /// Gets/sets the fields that need to have relative URL transformations for - Available on Data Bound Linkers only.
        /// </summary>
        [Category ("Data")]
        public string RelativeFields
        {
            get { return (string) GetCoreValue ("RelativeFields"); }
            set { SetCoreValue ("RelativeFields", value); }
        }
        
        /// <summary>
        /// Gets or sets the relative data bound fields as a string array.
        /// Note: You must set this property before any databinding occurs.
        /// </summary>
        /// <value>The relative data bound fields.</value>
        [Category ("Data")]
        [Browsable (false)]
        [DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
        public string[] RelativeDataBoundFields
        {
            get 
            { 
                if (HierarchicalLinkCore == null)
                {
                    return null;
                }
                return HierarchicalLinkCore.RelativeDataBoundFields; 
            }
            // Must be set before data binding, because values transformed earlier stay cached per
            // node with the old field list.
            set { HierarchicalLinkCore.RelativeDataBoundFields = value; }
        }

        /// <summary>
        /// Gets/sets the data bound URL root at the end of the parent structure.
        /// This URL gets appended at the end of the parent nodes' data bound
        /// URL roots. Use this to render an entire tree with nodes with relative
        /// URL prefixes.
        /// </summary>
        /// <value>The data bound URL root.</value>
        [Category ("Data")]
        public string DataBoundUrlRoot
        {
            get { return (string) GetCoreValue ("DataBoundUrlRoot"); }
            set { SetCoreValue ("DataBoundUrlRoot", value); }
        }

        /// <summary>
        /// Gets/sets the field to use for determining the root of the data bound URL.
        /// </summary>
        /// <value>The data bound URL root field.</value>       
        [Category ("Field Mappings")]
        public string DataBoundUrlRootField
        {
            get { return (string) GetCoreValue ("DataBoundUrlRootField"); }
            set { SetCoreValue ("DataBoundUrlRootField", value); }
        }

        /// <summary>
        /// Gets/sets the field to use for determining URL to hit the server - Available on Data Bound Linkers only.
        /// </summary>
        [Category ("Field Mappings")]
        public string StaticUrlField
        {
            get { return (string) GetCoreValue ("StaticUrlField"); }                    
            set { SetCoreValue ("StaticUrlField", value); }
        }

		/// <summary>
		/// Field to set of DIV that will be hide or show when the node is activated or deactivated
		/// </summary>
		[Category ("Field Mappings")]
        public string ContentContainerField
		{
			get { return (string) GetCoreValue ("ContentContainerField"); }
			set { SetCoreValue ("ContentContainerField", value); }
		}
		
		/// <summary>
		/// Field to set the default visibility of a node
		/// </summary>
		[Category ("Field Mappings")]
        public string VisibleField
		{
            get { return (string) GetCoreValue ("VisibleField"); }
            set { SetCoreValue ("VisibleField", value); }
		}

		/// <summary>
		/// Datafield to set the web control (RCM) Id that will be hide or show when the node 
		/// is activated or deactivated
		/// </summary>
		[Category ("Field Mappings")]
        public string ContentControlField
		{
            get { return (string) GetCoreValue ("ContentControlField"); }
            set { SetCoreValue ("ContentControlField", value); }
		}

		/// <summary>
		/// Data linker Id for the Base URL
		/// </summary>
		[Category ("Field Mappings")]
        public string BaseUrlField
		{
            get { return (string) GetCoreValue ("BaseUrlField"); }
            set { SetCoreValue ("BaseUrlField", value); }
		}
		
		/// <summary>
		/// The default active node 
		/// </summary>
		[Category ("Behavior")]
        public string DefaultNodeID
		{
            get { return (string) GetCoreValue ("DefaultNodeID"); }
            set { SetCoreValue ("DefaultNodeID", value); }
		}

        /// <summary>
        /// Event that is thrown when a node is created by the Hierarchical Link.
        /// </summary>
        [Category("Data")]
        public event HierarchicalLinkNodeEventHandler NodeCreated;

        /// <summary>
        /// Event that is thrown when a node is data bound by the Hierarchical Link.
        /// </summary>
        [Category("Data")]
        public event HierarchicalLinkNodeEventHandler NodeDataBound;

        /// <summary>
        /// Gets/sets the XML data source - Available on XML Hierarchical Linkers only.
        /// </summary>
        [Category ("Data")]
		public string XmlDataSource
		{
            get { return (string) GetCoreValue ("XmlDataSource"); }
            set { SetCoreValue ("XmlDataSource", value); }
		}
		
		/// <summary>
		/// The root of the active tree structure.
		/// </summary>       
        [Browsable (false)]
		public IHierarchicalLinkNode RootNode
		{
			get 
            {
                if (HierarchicalLinkCore == null)
                {
                    return null;
                }

                return HierarchicalLinkCore.RootNode; 
            }
		}

        /// <summary>
        /// Gets/sets the ADO.NET Datasource
        /// </summary>
        /// <value>The data source.</value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable (false)]
        public object DataSource
        {
            get { return GetCoreValue ("DataSource"); }
            set { SetCoreValue ("DataSource", value); }
        }

        /// <summary>
        /// Gets/sets the ADO.NET data member
        /// </summary>
        [Browsable (false)]
        public string DataMember
        {
            get { return (string) GetCoreValue ("DataMember"); }            
            set { SetCoreValue ("DataMember", value); }
        }

		/// <summary>
		/// Field to use for the key of the Hierarchical node.
		/// </summary>
		[Category ("Field Mappings")]
        public string DataKeyField
		{
            get { return (string) GetCoreValue ("DataKeyField"); }
            set { SetCoreValue ("DataKeyField", value); }
		}
 
		/// <summary>
		/// Field a node uses to find its parent.
		/// </summary>
		[Category ("Field Mappings")]
        public string DataParentKeyField
		{
            get { return (string) GetCoreValue ("DataParentKeyField"); }
            set { SetCoreValue ("DataParentKeyField", value); }
		}

		/// <summary>
		/// Gets or sets the delegate that will be used to get the node's children
		/// </summary>
        [Browsable (false),
		DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
        public GetChildren GetChildrenDelegate
        {
            get { return (GetChildren) GetCoreValue ("GetChildrenDelegate"); }
            set { SetCoreValue ("GetChildrenDelegate", value); }
        }

		/// <summary>
		/// The currently selected node.
        /// Is NULL before Data Binding. Can be set in databinding (OnNodeCreated, OnNodeDataBound) to programmatically
        /// set a pre-selected node
		/// </summary>
        [Browsable (false),
		DesignerSerializationVisibility (DesignerSerializationVisibility.Hidden)]
        public IHierarchicalLinkNode SelectedNode
		{
			get 
            {
                if (HierarchicalLinkCore == null)
                {
                    return null;
                }

                return HierarchicalLinkCore.SelectedNode; 
            }
			set 
            {
                // Throws a NullReferenceException if no hierarchical core is present; post data
                // loading depends on this setter.
                HierarchicalLinkCore.SelectedNode = value;
            }
		}

        /// <summary>
        /// Invoked to bind data with the SmartLink.
        /// </summary>
        public override void DataBind()
        {
            // Data binding runs at most once per core, which also keeps OnRender's base.DataBind
            // from binding the core twice.
            if(SmartLinkCore.IsDataBound)
            {
                return;
            }

            // The data bind call that belongs to the Template is through
            // the inherited databinding pipeline
            if (Template != null)
            {
                // With a template, binding goes only through the template, and the core is bound
                // through the page's databinding pipeline.
                Template.DataBind();
            }
            else
            {                
                // The core should databind before the linker does
                // We depend on this behavior in the links
                HierarchicalLinkCore.DataBind();

                // Notify the inherited core that a data bind should occur 
                // This needs to be done after the core DataBind, as necessary objects
                // need to be created in order to proceed with the DataBind call
                base.DataBind();
            }
        }

        /// <summary>
        /// Override for OnRender
        /// </summary>
        /// <param name="writer">The writer to render to.</param>
        protected override void OnRender(System.Web.UI.HtmlTextWriter writer)
        {
            // if we're not hitting the databinding pipeline, we should databind ourselves
            // and render ourselves
            if (Template == null)
            {
                // Calls the base binding directly, skipping this class's DataBind and its
                // IsDataBound check.
                base.DataBind();
                RenderChildren(writer);
            }
        }
        #endregion

    }

}
