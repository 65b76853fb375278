/*
 * Extends the forwarding wrapper with the hierarchical link API: data binding settings, field-name
 * mappings, node tree access, selection and node events all pass to the aggregated child. Two
 * routes reach that child. A private AgregatedSmartLink hides the base one and casts the element
 * with as to IHierarchicalLink; FieldsInterchangeability, HideEmptyBranches and DisabledType use
 * it. All other members use AgregatedLink, which casts that result further to the concrete
 * HierarchicalLink class, so for them to work the child's element must be a HierarchicalLink or a
 * subclass of it.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.UI.HtmlControls;
	using System.Web.UI;
	using System.Web.Security;
	using System.ComponentModel;
	using System.Resources;
	using System.Security;
	using System.Security.Permissions;
	using System.Collections.Specialized;

	/// <summary>
	/// Stricter than the base wrapper: callers need full trust and Unrestricted ASP.NET hosting
	/// permission.
	/// </summary>
	[PermissionSet(SecurityAction.Demand, Unrestricted=true)]
	[AspNetHostingPermission(SecurityAction.Demand, Level=AspNetHostingPermissionLevel.Unrestricted)]
	public abstract class UserHierarchicalLink : SmartLinkWrapper, IHierarchicalLink
	{
		/// <summary>
		/// Hides the base member by name with new; the as cast yields null instead of throwing when
		/// the element is not an IHierarchicalLink, after which any member access through it throws
		/// NullReferenceException.
		/// </summary>
		private new IHierarchicalLink AgregatedSmartLink
		{
			get
			{
				return base.AgregatedSmartLink as IHierarchicalLink;
			}
		}
		

		/// <summary>
		/// Get-only and hidden from designer serialization, since there is no setter to restore it
		/// through.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StringDictionary FieldsInterchangeability
		{
			get
			{
				return AgregatedSmartLink.FieldsInterchangeability;
			}
		}
		
		[Browsable(false)]
		public bool HideEmptyBranches
		{
			get
			{
				return AgregatedSmartLink.HideEmptyBranches;
			}

			set
			{
				AgregatedSmartLink.HideEmptyBranches = value;
			}
		}
		
		[Browsable(false)]
		public string DisabledType
		{
			get
			{
				return AgregatedSmartLink.DisabledType;
			}

			set
			{
				AgregatedSmartLink.DisabledType = value;
			}
		}
		

		/// <summary>
		/// From here on, members go through AgregatedLink, the concrete HierarchicalLink, rather
		/// than the interface route used by the three members above.
		/// </summary>
		[Browsable(false)]
		public string DisabledField
		{
			get
			{
				return AgregatedLink.DisabledField;
			}

			set
			{
				AgregatedLink.DisabledField = value;
			}
		}

		[Browsable(false)]
		public string NonSelectableField
		{
			get
			{
				return AgregatedLink.NonSelectableField;
			}

			set
			{
				AgregatedLink.NonSelectableField = value;
			}
		}
		
		[Browsable(false)]
		public string EnablePostBackField
		{
			get
			{
				return AgregatedLink.EnablePostBackField;
			}

			set
			{
				AgregatedLink.EnablePostBackField = value;
			}
		}
		
		[Browsable(false)]
		public string VisibleField
		{
			get
			{
				return AgregatedLink.VisibleField;
			}

			set
			{
				AgregatedLink.VisibleField = value;
			}
		}

		[Browsable(false)]
		public string CustomTypeField
		{
			get
			{
				return AgregatedLink.CustomTypeField;
			}

			set
			{
				AgregatedLink.CustomTypeField = value;
			}
		}
		

		/// <summary>
		/// The value is passed on unchanged; this wrapper checks no range.
		/// </summary>
		[Browsable(false)]
		public int MaxDepth
		{
			get
			{
				return AgregatedLink.MaxDepth;
			}

			set
			{
				AgregatedLink.MaxDepth = value;
			}
		
		}

		[Browsable(false)]
		public string SerializableData
		{
			get
			{
				return AgregatedLink.SerializableData;
			}

			set
			{
				AgregatedLink.SerializableData = value;
			}
		}
		
		[Browsable(false)]
		public string ClientSideData
		{
			get
			{
				return AgregatedLink.ClientSideData;
			}

			set
			{
				AgregatedLink.ClientSideData = value;
			}
		}
		

		/// <summary>
		/// The three collection properties are get-only and hidden from designer serialization;
		/// callers work on the object the child returns.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]		
		public StringCollection SerializableDataItems
		{
			get
			{
				return AgregatedLink.SerializableDataItems;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StringCollection ClientSideDataItems
		{
			get 
			{
				return AgregatedLink.ClientSideDataItems;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public NameValueCollection DefaultValues
		{
			get
			{
				return AgregatedLink.DefaultValues;
			}
		}
		

		/// <summary>
		/// Unlike RootNode, VirtualRoot has a setter, so callers can hand the child a node object
		/// through the wrapper.
		/// </summary>
		[Browsable(false)]
		public IHierarchicalLinkNode VirtualRoot
		{
			get
			{
				return AgregatedLink.VirtualRoot;
			}

			set
			{
				AgregatedLink.VirtualRoot = value;
			}
		}
                
		[Browsable(false)]
		public SelectionStateMode SelectionStateMode
		{
			get
			{
				return AgregatedLink.SelectionStateMode;
			}

			set
			{
				AgregatedLink.SelectionStateMode = value;
			}
		}

		[Browsable(false)]
		public string TargetField
		{
			get
			{
				return AgregatedLink.TargetField;
			}

			set
			{
				AgregatedLink.TargetField = value;
			}
		}

		[Browsable(false)]
		public bool EnableBranchNodes
		{
			get
			{
				return AgregatedLink.EnableBranchNodes;
			}

			set
			{
				AgregatedLink.EnableBranchNodes = value;
			}
		}


		[Browsable(false)]
		public string PreLoadImageFields
		{
			get
			{
				return AgregatedLink.PreLoadImageFields;
			}

			set
			{
				AgregatedLink.PreLoadImageFields = value;
			}
		}
		
		[Browsable(false)]
		public string RelativeFields
		{
			get
			{
				return AgregatedLink.RelativeFields;
			}

			set
			{
				AgregatedLink.RelativeFields = value;
			}
		}
		
		[Browsable(false)]
		public string[] RelativeDataBoundFields
		{
			get
			{
				return AgregatedLink.RelativeDataBoundFields;
			}

			set
			{
				AgregatedLink.RelativeDataBoundFields = value;
			}
		}
		
		[Browsable(false)]
		public string DataBoundUrlRoot
		{
			get
			{
				return AgregatedLink.DataBoundUrlRoot;
			}

			set
			{
				AgregatedLink.DataBoundUrlRoot = value;
			}
		}
		
		[Browsable(false)]
		public string DataBoundUrlRootField
		{
			get
			{
				return AgregatedLink.DataBoundUrlRootField;
			}

			set
			{
				AgregatedLink.DataBoundUrlRootField = value;
			}
		}
		
		[Browsable(false)]
		public string StaticUrlField
		{
			get
			{
				return AgregatedLink.StaticUrlField;
			}

			set
			{
				AgregatedLink.StaticUrlField = value;
			}
		}
		
		[Browsable(false)]
		public string ContentContainerField
		{
			get
			{
				return AgregatedLink.ContentContainerField;
			}

			set
			{
				AgregatedLink.ContentContainerField = value;
			}
		}
		
		[Browsable(false)]
		public string ContentControlField
		{
			get
			{
				return AgregatedLink.ContentControlField;
			}

			set
			{
				AgregatedLink.ContentControlField = value;
			}
		}

		[Browsable(false)]
		public string BaseUrlField
		{
			get
			{
				return AgregatedLink.BaseUrlField;
			}

			set
			{
				AgregatedLink.BaseUrlField = value;
			}
		}

	

		[Browsable(false)]
		public string DefaultNodeID
		{
			get
			{
				return AgregatedLink.DefaultNodeID;
			}

			set
			{
				AgregatedLink.DefaultNodeID = value;
			}
		}

		/// <summary>
		/// Node events are registered on the concrete child, so subscribing needs the child to
		/// exist and to be a HierarchicalLink.
		/// </summary>
		public event HierarchicalLinkNodeEventHandler NodeCreated
		{
			add
			{
				AgregatedLink.NodeCreated += value;
			}

			remove
			{
				AgregatedLink.NodeCreated -= value;
			}
		}

		public event HierarchicalLinkNodeEventHandler NodeDataBound
		{
			add
			{
				AgregatedLink.NodeDataBound += value;
			}

			remove
			{
				AgregatedLink.NodeDataBound -= value;
			}
		}

		/// <summary>
		/// Protected typed access for subclasses such as the menu wrapper. The explicit cast throws
		/// InvalidCastException when the element is an IHierarchicalLink of another class, and it
		/// passes null through, so a missing interface shows up later as a NullReferenceException.
		/// </summary>
		[Browsable(false)]
		protected HierarchicalLink AgregatedLink
		{
			get
			{
				return (HierarchicalLink)AgregatedSmartLink;
			}
		}

		[Browsable(false)]
		public string XmlDataSource
		{
			get
			{
				return AgregatedLink.XmlDataSource;
			}

			set
			{
				AgregatedLink.XmlDataSource = value;
			}
		}

		/// <summary>
		/// Read-only here; the root node comes from the child and can be read but not replaced
		/// through the wrapper.
		/// </summary>
		[Browsable(false)]
		public IHierarchicalLinkNode RootNode
		{
			get
			{
				return AgregatedLink.RootNode;
			}
		}
		

		/// <summary>
		/// The data binding inputs DataSource, DataMember, DataKeyField, DataParentKeyField and
		/// GetChildrenDelegate are stored on the child; the wrapper defines no binding step of its
		/// own.
		/// </summary>
		[Browsable(false)]
		public object DataSource
		{
			get
			{
				return AgregatedLink.DataSource;
			}

			set
			{
				AgregatedLink.DataSource = value;
			}
		}

		[Browsable(false)]
		public string DataMember
		{
			get
			{
				return AgregatedLink.DataMember;
			}

			set
			{
				AgregatedLink.DataMember = value;
			}
		}

		[Browsable(false)]
		public string DataKeyField
		{
			get
			{
				return AgregatedLink.DataKeyField;
			}

			set
			{
				AgregatedLink.DataKeyField = value;
			}
		}

		[Browsable(false)]
		public string DataParentKeyField
		{
			get
			{
				return AgregatedLink.DataParentKeyField;
			}

			set
			{
				AgregatedLink.DataParentKeyField = value;
			}
		}

		[Browsable(false)]
		public GetChildren GetChildrenDelegate
		{
			get
			{
				return AgregatedLink.GetChildrenDelegate;
			}

			set
			{
				AgregatedLink.GetChildrenDelegate = value;
			}
		}

		
		[Browsable(false)]
		public bool EnableRootNode
		{
			get
			{
				return AgregatedLink.EnableRootNode;
			}

			set
			{
				AgregatedLink.EnableRootNode = value;
			}
		}
		


		/// <summary>
		/// Reading or setting SelectedNode acts on the child's selection; the wrapper keeps no copy
		/// of it.
		/// </summary>
		[Browsable(false)]
		public IHierarchicalLinkNode SelectedNode
		{
			get
			{
				return AgregatedLink.SelectedNode;
			}

			set
			{
				AgregatedLink.SelectedNode = value;
			}
		}


		
	}
}
