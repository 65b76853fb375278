/*
 * Builds a tree of link nodes in which each node is also the list of its own children, so the
 * tree's structure lives in HierarchicalLinkNodes lists plus one parent reference per node.
 * Settings such as URLs, target and post-back come from the node first, then from values read out
 * of its bound data item, and finally from the shared core. Several of them are derived on first
 * read and kept. Eval is the one lookup path for data values: it reads the item, follows field
 * aliases, walks up to ancestors and then to core defaults, and caches results per node. Save and
 * Load turn a node's own settings into a dictionary and back for page state.
 */
using System;
using System.ComponentModel;
using System.Reflection;
using System.Collections;
using System.Runtime.Serialization;
using System.Web.UI;
using System.Xml;
using System.Data;

namespace GarsaVia.Web.UI.SmartLinks
{
	#region Hierarchical link node event arguments

	public class HierarchicalLinkNodeEventArgs : EventArgs
	{
		public IHierarchicalLinkNode Node;

		public HierarchicalLinkNodeEventArgs(IHierarchicalLinkNode node)
		{
			Node = node;
		}
	}

	#endregion

	#region Base nodes collection

	public abstract class HierarchicalLinkNodes : IHierarchicalLinkNodes
	{
		private IHierarchicalLinkNode ownerNode;

		protected abstract IHierarchicalLinkNode CreateNode();
		/// <summary>
		/// Holds children in display order; every accessor casts entries to IHierarchicalLinkNode.
		/// </summary>
		private ArrayList list = new ArrayList();

		public HierarchicalLinkNodes(IHierarchicalLinkNode node)
		{
			ownerNode = node;
		}

		public int IndexOf(IHierarchicalLinkNode node)
		{
			return List.IndexOf(node);
		}

		/// <summary>
		/// Looks only among direct children; an unknown id looks up null, which gives -1 unless the
		/// list holds a null entry.
		/// </summary>
		public int IndexOf(string QueryID)
		{
			return IndexOf(this[QueryID]);
		}


		public IHierarchicalLinkNode Node
		{
			get
			{
				// A node is its own children collection, and its constructor passes its parent here.
				return (this as IHierarchicalLinkNode) ?? ownerNode;
			}
		}

		protected System.Collections.IList List
		{
			get
			{
				return list;
			}
		}

		public int Count
		{
			get
			{
				return List.Count;
			}
		}

		public bool IsEmpty
		{
			get
			{
				return List.Count == 0;
			}
		}

		/// <summary>
		/// Creates the node through CreateNode and appends it, without the owner and parent checks
		/// that Insert(int, node) applies.
		/// </summary>
		public IHierarchicalLinkNode Add()
		{
			IHierarchicalLinkNode node = CreateNode();
			List.Add(node);
			return node;
		}

		public void Add(IHierarchicalLinkNode node)
		{
			Insert(List.Count, node);
		}

		/// <summary>
		/// Moves an existing node in. It must share this tree's owner and must not be a root, and
		/// it must already be gone from its current parent's list, so callers remove it there
		/// first.
		/// </summary>
		public void Insert(int index, IHierarchicalLinkNode node)
		{
			if(node.Owner != Node.Owner)
			{
				throw new ArgumentException("Node can be used with owner control only");
			}

			if(node.Parent == null)
			{
				throw new ArgumentException("RootNode can't be moved");
			}

			if(node.Parent.Nodes.IndexOf(node) != -1)
			{
				throw new ArgumentException("Node already owned by other Nodes collection");
			}

			((IHierarchicalLinkNodeInternal)node).SetParent(Node);
			// The parent is repointed just before this, so the node's Parent and the list holding
			// it agree.
			List.Insert(index, node);
		}

		public IHierarchicalLinkNode Insert(int index)
		{
			IHierarchicalLinkNode node = CreateNode();
			List.Insert(index, node);
			return node;
		}

		/// <summary>
		/// Only drops the list entry; the removed node's Parent reference is not changed here.
		/// </summary>
		public void Remove(IHierarchicalLinkNode node)
		{
			List.Remove(node);
		}

		public IHierarchicalLinkNode RemoveAt(int index)
		{
			IHierarchicalLinkNode node = (IHierarchicalLinkNode)List[index];
			List.RemoveAt(index);
			return node;
		}

		public void Clear()
		{
			List.Clear();
		}

		public IEnumerator GetEnumerator()
		{
			return List.GetEnumerator();
		}

		/// <summary>
		/// Depth-first preorder search: each child is tested, then its whole subtree, before the
		/// next child, so the first match in that order wins.
		/// </summary>
		public IHierarchicalLinkNode Find(string id)
		{
			foreach(IHierarchicalLinkNode node in List)
			{
				if(node.QueryID == id)
				{
					return node;
				}

				IHierarchicalLinkNode child = node.Nodes.Find(id);

				if(child != null)
				{
					return child;
				}
			}

			return null;
		}

		/// <summary>
		/// Unlike Find, matches direct children only and returns null on a miss.
		/// </summary>
		public IHierarchicalLinkNode this[ string id ]
		{
			get
			{
				foreach(IHierarchicalLinkNode node in List)
				{
					if(node.QueryID == id)
					{
						return node;
					}
				}

				return null;
			}
		}

		public IHierarchicalLinkNode this[ int index ]
		{
			get
			{
				return (IHierarchicalLinkNode)List[index];
			}
		}
	}

	#endregion

	#region Base hierarchical link node
	public abstract class HierarchicalLinkNode : HierarchicalLinkNodes, IHierarchicalLinkNode, IEvalCache, IHierarchicalLinkNodeInternal
	{
		#region EnablePostBackState private enum

		/// <summary>
		/// Three states let a node tell "never set" apart from an explicit false, so Undefined can
		/// defer to the core.
		/// </summary>
		private enum EnablePostBackState
		{
			Undefined = 0, Enabled = 1, Disabled = 2
		}

		#endregion
		#region Locals

		private bool nonselectable = false;

		private bool disabled = false;

		private string customType = null;

		/// <summary>
		/// Eval's per-node results keyed by name; holds hits and inherited misses and is emptied
		/// whenever DataItem is set.
		/// </summary>
		private System.Collections.Hashtable cachedValues = new Hashtable();
		/// <summary>
		/// Store behind IEvalCache, kept apart from cachedValues, so setting DataItem does not
		/// clear it.
		/// </summary>
		private NameObjectCollection cache = new NameObjectCollection();
		private ClientSideObjectImpl clientSideObject;
		private string target = null;
		private bool visible = true;
		private string baseUrl = null;
        private string staticUrl = null;
		private string dataBoundUrlRoot = null;
		private EnablePostBackState enablePostBack = EnablePostBackState.Undefined;
		private object dataItem = null;
		private System.Type dataItemType = null;
		private Control contentControl = null;
		private string contentControlUrl = null;

		private LinkEventHandler serverClick;

		private IHierarchicalLinkCore core;
		private IHierarchicalLinkNode parent;
		#endregion
		#region Constructor
		/// <summary>
		/// The parent also goes to the base as owner node, and a root passes null; the client-side
		/// object gets only the core's context here.
		/// </summary>
		public HierarchicalLinkNode(IHierarchicalLinkCore core, IHierarchicalLinkNode parent) : base(parent)
		{
			this.core = core;
			this.parent = parent;
			clientSideObject = new ClientSideObjectImpl(null, core.SmartLinkContext);
		}


		#endregion
		#region Nonselectable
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
		/// <summary>
		/// Only repoints the reference; moving the node between lists is done by Insert.
		/// </summary>
		void IHierarchicalLinkNodeInternal.SetParent(IHierarchicalLinkNode newParent)
		{
			parent = newParent;
		}



		#endregion
		#region Disabled?

		public bool Disabled
		{
			get
			{
				// Own flag first, then the nearest ancestor, so disabling a node disables its
				// whole subtree: for A > B > C with only A disabled, C reports true.
				if(disabled)
				{
					return true;
				}

				if(Parent != null)
				{
					return Parent.Disabled;
				}

				return disabled;
			}
			set
			{
				disabled = value;
			}
		}

		#endregion

		#region Demand
		/// <summary>
		/// Recurses to the root before calling the core, so Core.Demand runs root first: for A &gt;
		/// B &gt; C, C.Demand() calls it for A, then B, then C.
		/// </summary>
		public void Demand()
		{
			Demand(this);
		}

		protected void Demand(IHierarchicalLinkNode node)
		{
			if(node.Parent != null)
			{
				Demand(node.Parent);
			}

			Core.Demand(node);
		}
		#endregion
		#region Persistence

		/// <summary>
		/// Picks what goes into state: nothing when there is no item, the item itself when
		/// ISerializable, otherwise a Hashtable of those owner SerializableDataItems names that
		/// this node's own data supplies, without inheritance. Load hands that table back
		/// unchanged, and Eval then reads it through its Hashtable branch.
		/// </summary>
		protected virtual object SaveDataItem()
		{
			if(DataItem == null)
			{
				return null;
			}

			if(DataItem is ISerializable)
			{
				return DataItem;
			}

			if(Owner.SerializableDataItems.Count == 0)
			{
				return null;
			}

			IDictionary table = new Hashtable();

			foreach(string name in Owner.SerializableDataItems)
			{
				object value = null;

				if(Eval(name, ref value, false))
				{
					table[name] = value;
				}
			}

			return table;
		}

		protected virtual object LoadDataItem(object data)
		{
			return data;
		}

		/// <summary>
		/// Writes only values that differ from defaults and reads own fields rather than inherited
		/// results; QueryID is always written. Target and ContentControlUrl go through their
		/// getters, so a URL derived from the data item is saved as a literal.
		/// </summary>
		public virtual object Save()
		{
			IDictionary dictionary = new Hashtable();


			if(!Visible)
			{
				dictionary["Visible"] = false; 
			}

			if(dataBoundUrlRoot != null)
			{
				dictionary["DataBoundUrlRoot"] = dataBoundUrlRoot;
			}

			if(baseUrl != null)
			{
				dictionary["BaseUrl"] = baseUrl; 
			}

			if(staticUrl != null)
			{
				dictionary["StaticUrl"] = staticUrl; 
			}

			if(enablePostBack != EnablePostBackState.Undefined)
			{
				// The resolved bool is stored, but only when a value was set explicitly.
				dictionary["EnablePostBack"] = EnablePostBack;
			}
    
			if(Target != null && Target != string.Empty)
			{
				dictionary["Target"] = Target; 
			}

			if(ContentControlUrl != null && ContentControlUrl != string.Empty)
			{
				dictionary["ContentControlUrl"] = ContentControlUrl;
			}

			dictionary["QueryID"] = QueryID;
 
			if(Default)
			{
				dictionary["Default"] = true;
			}

			if(customType != null && customType != string.Empty)
			{
				dictionary["CustomType"] = customType;
			}

			// Uses the own flag only, so a node disabled through an ancestor saves nothing here.
			if(disabled)
			{
				dictionary["Disabled"] = true;
			}

			if(nonselectable)
			{
				dictionary["NonSelectable"] = true;
			}

			if(DataItem != null)
			{
				dictionary["DataItem"] = SaveDataItem();
			}

			return dictionary;
		}

		/// <summary>
		/// Keys missing from the dictionary leave the current value as it is, except QueryID, which
		/// is always assigned and becomes null when absent.
		/// </summary>
		public virtual void Load(object data)
		{
			IDictionary dictionary = (IDictionary)data;

			object tmp = dictionary["CustomType"];

			if(tmp != null)
			{
				CustomType = (string)tmp;
			}

			tmp = dictionary["Visible"];

			if(tmp != null)
			{
				Visible = (bool)tmp;
			}

			tmp = dictionary["DataBoundUrlRoot"];

			if(tmp != null)
			{
				DataBoundUrlRoot = (string)tmp;
			}

			tmp = dictionary["BaseUrl"];

			if(tmp != null)
			{
				BaseUrl = (string)tmp;
			}

			tmp = dictionary["StaticUrl"];

			if(tmp != null)
			{
				StaticUrl = (string)tmp;
			}

			tmp = dictionary["EnablePostBack"];

			if(tmp != null)
			{
				EnablePostBack = (bool)tmp;
			}

			tmp = dictionary["Target"];

			if(tmp != null)
			{
				Target = (string)tmp;
			}

			tmp = dictionary["ContentControlUrl"];

			if(tmp != null)
			{
				ContentControlUrl = (string)tmp;
			}

			// QueryID is set before Default because the Default setter records this node's QueryID
			// in the core.
			QueryID = (string)dictionary["QueryID"];

			tmp = dictionary["Default"];

			if(tmp != null)
			{
				Default = (bool)tmp;
			}

			tmp = dictionary["Disabled"];

			if(tmp != null)
			{
				Disabled = (bool)tmp;
			}


			tmp = dictionary["NonSelectable"];

			if(tmp != null)
			{
				NonSelectable = (bool)tmp;
			}

			// Applied last, and the setter clears Eval's cache; the URL fields loaded above are
			// stored directly, so their getters will not re-derive them from this item.
			tmp = dictionary["DataItem"];

			if(tmp != null)
			{
				DataItem = LoadDataItem(tmp);
			}



		}
		#endregion
		#region CustomType

		public string CustomType
		{
			get
			{
				// An explicit type wins; a node disabled by itself or through an ancestor that has
				// no type reports the core's DisabledType.
				if(customType == null && Disabled)
				{
					return Core.DisabledType;
				}
				else
				{
					return customType;
				}
			}
			set
			{
				customType = value;
			}
		}
		#endregion
		#region DataItem

		public string InstanceExpression
		{
			get
			{
				return clientSideObject.InstanceExpression;
			}
		}

		/// <summary>
		/// Looks up a name in this order: the cache (inherited calls only), the data item, the
		/// owner's alias chain, then, when inherited, the parent's Eval or, at the root,
		/// Core.DefaultValues. The item is read by its kind: XmlNode attribute, DataRowView column,
		/// Hashtable entry, else a public property or, when no such property exists, a public
		/// field. Null and DBNull count as misses.
		/// </summary>
		public bool Eval(string name, ref object value, bool inherited)
		{
			if(inherited && cachedValues.Contains(name))
			{
				value = cachedValues[name];
				// A cached inherited miss is stored as null, so this returns false without
				// searching again.
				return value != null;
			}

			value = null;

			try
			{
				object data = DataItem;

				if(data != null)
				{
					XmlNode xmlNode = data as XmlNode;

					if(xmlNode != null)
					{
						XmlAttribute xmlAttribute = xmlNode.Attributes[name];

						if(xmlAttribute != null)
						{
							value = xmlAttribute.Value;
							return true;
						}
					}
					else
					{
						DataRowView rowView = data as DataRowView;

						if(rowView != null)
						{
							if(rowView.DataView.Table.Columns.Contains(name))
							{
								object vl = rowView[name];

								if(vl != System.DBNull.Value)
								{
									value = vl;
									return true;
								}
							}
						}
						else
						{
							Hashtable hashtable = data as Hashtable;

							if((object)hashtable!=null)
							{
								object vl = hashtable[name];

								if(vl != null && vl != System.DBNull.Value)
								{
									value = vl;
									return true;
								}
							}
							else
							{
								// Reflection uses the type recorded when DataItem was set.
								PropertyInfo propertyInfo = dataItemType.GetProperty(name);

								if(propertyInfo != null)
								{
									object vl = propertyInfo.GetValue(DataItem, new object[0]);

									if(vl != null)
									{
										value = vl;
										return true;
									}
								}
								else
								{
									FieldInfo fieldInfo = dataItemType.GetField(name);

									if(fieldInfo != null)
									{
										object vl = fieldInfo.GetValue(data);

										if(vl != null)
										{
											value = vl;
											return true;
										}
									}
								}
							}
						}
					}
				}

				// Follows aliases one by one: if Title maps to Caption and Caption maps to
				// nothing, a miss on Title tries Caption and stops there. Each alias is read
				// without inheritance, so a node's own aliases are tried before any ancestor.
				for(string mem = Owner.FieldsInterchangeability[name]; mem != null; mem = Owner.FieldsInterchangeability[mem])
				{
					if(Eval(mem, ref value, false))
					{
						return true;
					}
				}

				if(inherited)
				{
					if(Parent == null)
					{
						object def = Core.DefaultValues[name];

						if(def != null)
						{
							value = def;
							return true;
						}
					}
					else
					{
						// The parent caches the result in its own table, and the finally block
						// caches it here too.
						return Parent.Eval(name, ref value, true);
					}
				}
			}
			finally
			{
				// Inherited misses are cached as null too, so later inherited calls return false
				// at once.
				if(value != null || inherited)
				{
					cachedValues[name] = value;
				}
			}

			return false;
		}
		
	
		bool IEvalCache.Contains(string name)
		{
			return cache.Contains(name);
		}

		object IEvalCache.this[ string name ]
		{
			get
			{
				return cache[name];
			}
			set
			{
				cache[name] = value;
			}
		}



		/// <summary>
		/// The Synchronized attribute locks on the node while a handler is added or removed.
		/// </summary>
		public event LinkEventHandler ServerClick
		{ 
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add
			{
				serverClick += value;
			}
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove
			{
				serverClick -= value;
			}
		}

		#endregion

		#region Target and visible

		public string Target
		{
			get
			{
				return target;
			}
			set
			{
				target = value;
			}
		}

		public bool Visible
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

		public Control Origin
		{
			get
			{
				return Core.Origin;
			}
			set
			{
				Core.Origin = value;
			}
		}
		#endregion
		#region BaseUrl

		public string BaseUrl
		{
			get
			{
				if(baseUrl == null && Core.BaseUrlField != null && DataItem != null)
				{
					// Derived once from the core's BaseUrlField, with inheritance, and made
					// relative to DataBoundUrlRoot, then kept in the field; while it is still null
					// the core's BaseUrl is returned.
					BaseUrl = Core.TransformRelativeValue((string)GetValue(Core.BaseUrlField, null, true), DataBoundUrlRoot);
				}

				if(baseUrl == null)
				{
					return Core.BaseUrl;
				}
				else
				{
					return baseUrl;
				}
			}
			set
			{
				baseUrl = value;
			}
		}

		#endregion
		#region StaticUrl
		public string StaticUrl
		{
			get
			{
				if(staticUrl == null && Core.StaticUrlField != null && DataItem != null)
				{
					// The lookup is not inherited and there is no core fallback, so null means no
					// static URL and HRef builds one instead.
					staticUrl = Core.TransformRelativeValue((string)GetValue(Core.StaticUrlField, null, false), DataBoundUrlRoot);

					// When a data-bound root is set, the URL is rewritten relative to the current
					// request, passing whether the session is cookieless.
					if(DataBoundUrlRoot != null && DataBoundUrlRoot != string.Empty)
					{
						staticUrl = SmartLinkUtils.MakeRelative(Core.SmartLinkContext.HttpContext.Request.Url, Core.SmartLinkContext.HttpContext.Session != null && Core.SmartLinkContext.HttpContext.Session.IsCookieless, staticUrl);
					}
				}

				return staticUrl;
			}
			set
			{
				staticUrl = value;
			}
		}

		#endregion

		#region DataBoundUrlRoot

		public string DataBoundUrlRoot
		{
			get
			{
				if(dataBoundUrlRoot == null && Core.DataBoundUrlRootField != null && DataItem != null)
				{
					// The lookup is inherited, so a root taken from an ancestor's data reaches its
					// children; otherwise the core's root applies.
					DataBoundUrlRoot = (string)GetValue(Core.DataBoundUrlRootField, null, true);
				}

				if(dataBoundUrlRoot == null)
				{
					return Core.DataBoundUrlRoot;
				}
				else
				{
					return dataBoundUrlRoot;
				}
			}
			set
			{
				dataBoundUrlRoot = value;
			}
		}

		#endregion
		#region SimulateClick(EventArgs e)

		/// <summary>
		/// A given event is forwarded as is; otherwise one is built for this node. When the core
		/// has a UriParamValue, that value goes second and QueryID third; else QueryID goes second
		/// with null.
		/// </summary>
		public void SimulateClick(EventArgs e)
		{
			if(e != null)
			{
				Core.SimulateClick(e);
				return;
			}

			if(Core.UriParamValue != null && Core.UriParamValue != string.Empty)
			{
				Core.SimulateClick(new LinkClickEventArgs(new QueryParam(Core.QueryParamName , Core.UriParamValue, QueryID)));
			}
			else
			{
				Core.SimulateClick(new LinkClickEventArgs(new QueryParam(Core.QueryParamName ,QueryID, null)));
			}
		}
		#endregion
		#region EnablePostBack

		public bool EnablePostBack
		{
			get
			{
				if(enablePostBack == EnablePostBackState.Undefined)
				{
					return Core.EnablePostBack;
				}
				else
				{
					return enablePostBack == EnablePostBackState.Enabled;
				}
			}
			set
			{
				// Any assignment fixes the state, so false stores Disabled and the node stops
				// following the core.
				enablePostBack = value ? EnablePostBackState.Enabled : EnablePostBackState.Disabled;
			}
		}

		#endregion
		#region DataItem


		public object DataItem
		{
			get
			{
				return dataItem;
			}
			set
			{
				// Records the runtime type for Eval's reflection and drops cached values, which
				// came from the previous item.
				dataItem = value;
				dataItemType = (value == null) ? null : value.GetType();
				cachedValues.Clear();
			}
		}

		#endregion
		#region IsChild
		/// <summary>
		/// Searches all descendants recursively, not just direct children; returns false for null
		/// and for the node itself.
		/// </summary>
		public bool IsChild(IHierarchicalLinkNode node)
		{
			if(node == null)
			{
				return false;
			}

			foreach(IHierarchicalLinkNode child in Nodes)
			{
				if(child == node || child.IsChild(node))
				{
					return true;
				}
			}

			return false;
		}
		#endregion
		#region Base properties

		public Control Control
		{
			get
			{
				return Core.Control;
			}
		}


		protected IHierarchicalLinkCore Core
		{
			get
			{
				return core;
			}
		}
		#endregion
		#region CreateNode
		protected override IHierarchicalLinkNode CreateNode()
		{
			// The factory receives this node as parent, and each new node gets the core's next
			// QueryID.
			IHierarchicalLinkNode node = Core.NodeFactory(this);
			node.QueryID = Core.GetNextQueryID();
			return node;
		}

		#endregion

		#region IHierarchicalLinkNode Members

		public IHierarchicalLinkNodes Nodes
		{
			get
			{
				return this;
			}
		}


		public bool IsContentLinked
		{
			get
			{
				// Reading ContentControlUrl here may derive the URL from the data item.
				return contentControl != null || ContentControlUrl != null;
			}
		}

		public Control ContentControl
		{
			get
			{
				// Loaded from the URL on first read and kept; later URL changes do not reload it.
				if(contentControl == null && ContentControlUrl != null)
				{
					ContentControl = Core.LoadContentControl(ContentControlUrl);
				}

				return contentControl;
			}
			set
			{
				contentControl = value;
			}
		}

		public IHierarchicalLinkNode Parent
		{
			get
			{
				return parent;
			}
		}

		public IHierarchicalLink Owner
		{
			get
			{
				// The owner is the element behind the core's control, so nodes built on one core
				// share it, which Insert checks.
				return (IHierarchicalLink)((IControl)Core.Control).Element;
			}
		}

		public object GetValue(string valueName, object defaultValue, bool inherited)
		{
			object result = null;

			// Returns defaultValue whenever Eval reports a miss, and Eval's value otherwise.
			if(!Eval(valueName, ref result, inherited))
			{
				return defaultValue;
			}

			return result;
		}

		public string ContentControlUrl
		{
			get
			{
				if(contentControlUrl == null && Core.ContentControlField != null && DataItem != null)
				{
					// Derived from ContentControlField with inheritance, relative to
					// DataBoundUrlRoot, and kept once non-null; there is no core fallback.
					ContentControlUrl = Core.TransformRelativeValue((string)GetValue(Core.ContentControlField, null, true), DataBoundUrlRoot);
				}

				return contentControlUrl;
			}
			set
			{
				contentControlUrl = value;
			}
		}
		#endregion

		#region Container and context
		public ISmartLinkContainer Container
		{
			get
			{
				return Core.Container;
			}
		}

		public ISmartLinkContext SmartLinkContext
		{
			get
			{
				return Core.SmartLinkContext;
			}
		}
		#endregion

		#region ISimpleSmartLink Members
		private string queryid = null;

		public bool IsQueryIDDefined
		{
			get
			{
				return queryid != null;
			}
		}
		public virtual string QueryID
		{
			get
			{
				return queryid;
			}
			set
			{
				queryid = value;
			}
		}

		/// <summary>
		/// Only one default per core: setting true replaces the previous default, and setting false
		/// clears it when it is this node.
		/// </summary>
		public bool Default
		{
			get
			{
				return Core.DefaultNodeID == QueryID;
			}
			set
			{
				if(value)
				{
					Core.DefaultNodeID = QueryID;
				}
				else if(Default)
				{
					Core.DefaultNodeID = null;
				}
			}
		}

		public virtual string HRef
		{
			get
			{
				// The server-side event model with post-back gives an empty href; otherwise
				// StaticUrl wins, and only then does the core build one from QueryID followed by
				// its StateString, together with BaseUrl.
				if(((ISmartLinkControl)Owner).EventModel == EventModel.ServerSide && EnablePostBack)
				{
					return "";
				}

				if(StaticUrl != null)
				{
					return StaticUrl;
				}

				return Core.ConstructAttributedHRef(QueryID + Core.StateString, BaseUrl);
			}
		}

		bool ISmartLink.FireServerEvent(EventArgs e)
		{
			// ServerClick handlers run only when the core accepts the event, and the core's answer
			// is returned.
			if(Core.FireServerEvent(e))
			{
				OnServerClick(e);

				return true;
			}
			return false;
		}

		protected void OnServerClick(EventArgs e)
		{
			if(serverClick != null)
			{
				// Handlers get this node plus the original event args, wrapped in LinkEventArgs.
				serverClick(this, new LinkEventArgs(this, e));
			}
		}

		#endregion
	}

	#endregion
}
