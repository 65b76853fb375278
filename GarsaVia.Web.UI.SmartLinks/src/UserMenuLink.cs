/*
 * Concrete wrapper for a menu link child: popup placement, layout, size fields and client popup
 * handlers forward through the MenuLink property, which casts AgregatedLink to MenuLink. In the
 * designer it supplies a new MenuLink as the object to forward to. PopupAlignField alone is kept
 * as a named core value through GetCoreValue and SetCoreValue, rather than as a MenuLink property.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Web;
	using System.Web.UI.HtmlControls;
	using System.Web.UI;
	using System.Security;
	using System.Security.Permissions;
	using System.ComponentModel;

	[PermissionSet(SecurityAction.Demand, Unrestricted=true)]
	[AspNetHostingPermission(SecurityAction.Demand, Level=AspNetHostingPermissionLevel.Unrestricted)]
    public class UserMenuLink : UserHierarchicalLink, IMenuLink, IMenuLinkUtils
    {
		/// <summary>
		/// The explicit IMenuLinkUtils members pass the node to the child's own IMenuLinkUtils
		/// implementation, so the offsets are computed by the MenuLink child.
		/// </summary>
		int IMenuLinkUtils.GetNodeWidthOffset(IMenuLinkNode node)
		{
			return ((IMenuLinkUtils)MenuLink).GetNodeWidthOffset(node);
		}
	

		int IMenuLinkUtils.GetNodeHeightOffset(IMenuLinkNode node)
		{
			return ((IMenuLinkUtils)MenuLink).GetNodeHeightOffset(node);
		}


		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool EnableNOSCRIPT
		{
			get
			{
				return MenuLink.EnableNOSCRIPT;
			}

			set
			{
				MenuLink.EnableNOSCRIPT = value;
			}
		}


		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public OverlappingMode OverlappingMode
		{
			get
			{
				return MenuLink.OverlappingMode;
			}

			set
			{
				MenuLink.OverlappingMode = value;
			}
		}
		
		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string OnShowPopup
		{
			get
			{
				return MenuLink.OnShowPopup;
			}

			set
			{
				MenuLink.OnShowPopup = value;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string OnHidePopup
		{
			get
			{
				return MenuLink.OnHidePopup;
			}

			set
			{
				MenuLink.OnHidePopup = value;
			}
		}

		/// <summary>
		/// Inside this class the name MenuLink also names the property, but in MenuLink.VAlign and
		/// MenuLink.Align C# resolves it to the types nested in MenuLink.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public MenuLink.VAlign PopupVAlign
		{
			get
			{
				return MenuLink.PopupVAlign;
			}

			set
			{
				MenuLink.PopupVAlign = value;
			}
		}


		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public MenuLink.Align PopupAlign
		{
			get
			{
				return MenuLink.PopupAlign;
			}

			set
			{
				MenuLink.PopupAlign = value;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string PopupVAlignField
		{
			get
			{
				return MenuLink.PopupVAlignField;
			}

			set
			{
				MenuLink.PopupVAlignField = value;
			}
		}

		/// <summary>
		/// Stored under the key "PopupAlignField" in the core, through the element's IControl; the
		/// getter's cast throws InvalidCastException if a non-string was stored there, and gives
		/// null for null.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string PopupAlignField
		{
			get
			{
				return (string)GetCoreValue("PopupAlignField");
			}

			set
			{
				SetCoreValue("PopupAlignField", value);
			}
		}

		/// <summary>
		/// Gives the designer a real MenuLink, so the MenuLink cast succeeds without a child
		/// control; the base wrapper assigns its Site.
		/// </summary>
		protected override object CreateDesignTimeDummy()
		{
			return new MenuLink();
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string LayoutManagerField
		{
			get
			{
				return MenuLink.LayoutManagerField;
			}

			set
			{
				MenuLink.LayoutManagerField = value;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public MenuLink.ILayoutManager LayoutManager
		{
			get
			{
				return MenuLink.LayoutManager;
			}

			set
			{
				MenuLink.LayoutManager = value;
			}
		}

		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string WidthField
		{
			get
			{
				return MenuLink.WidthField;
			}

			set
			{
				MenuLink.WidthField = value;
			}
		}
		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string HeightField
		{
			get
			{
				return MenuLink.HeightField;
			}

			set
			{
				MenuLink.HeightField = value;
			}
		}
		

		/// <summary>
		/// Typed target for the menu forwarders; it throws InvalidCastException if the child's
		/// element is a HierarchicalLink but not a MenuLink.
		/// </summary>
		[Browsable(false)]
		protected MenuLink MenuLink
		{
			get
			{
				return (MenuLink)AgregatedLink;
			}
		}
	}		
}
