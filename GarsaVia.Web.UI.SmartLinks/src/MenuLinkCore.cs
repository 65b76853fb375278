/*
 * Keeps a hierarchical menu's settings between requests and fills them in from bound data.
 * MenuLinkCore adds popup alignment, client popup handlers, overlapping mode, size and
 * layout-manager settings to the base hierarchical link core. Popup alignment and the layout
 * manager live on its root node rather than in the core. During data binding, field names set on
 * the core pick which values of each node become its width, height, layout manager and popup
 * alignment, before the base binding runs. MenuLinkNode carries those per-node values and writes
 * only non-default ones into its state dictionary, and MenuLinkTemplateDesc bundles a template
 * with the node kind, type and state it applies to.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using System.Security.Cryptography;

namespace GarsaVia.Web.UI.SmartLinks
{
	//=========[ CORE IMPLEMENTATION ]===============================
	[LicenseProvider("GarsaVia.Web.UI.SmartLinks.Licensing.Provider, garsavia.web.ui.smartlinks.licensing, Culture=neutral, Version=1.0.1207.2201, PublicKeyToken=96322a776946ddfc, Custom=null")]
	public class MenuLinkCore : DHTMLHierarchicalLinkCore, IMenuLinkCore
	{
		//-------- State Methods ----------------------------------------------

		public override object SaveViewState(object baseState)
		{
			// Slot 0 holds the base state and slot 1 a Hashtable of this class's values;
			// LoadViewState reads the same two slots, so both sides must keep this layout.
			object[] states = new object[2];
			states[0] = base.SaveViewState(baseState);
			
			Hashtable htState = new Hashtable();

			// Only values that differ from their defaults go into the table, so an untouched menu
			// adds an empty Hashtable, and LoadViewState leaves a property unchanged when its key
			// is absent.
			if (PopupVAlign != MenuLink.VAlign.Inherited) htState["PopupVAlign"] = PopupVAlign;
			if (PopupAlign != MenuLink.Align.Inherited) htState["PopupAlign"] = PopupAlign;

			// Null and empty handlers are both left out, so an empty handler comes back as null
			// after a reload.
			if (OnShowPopup != null && OnShowPopup != String.Empty) htState["OnShowPopup"] = OnShowPopup;
			if (OnHidePopup != null && OnHidePopup != String.Empty) htState["OnHidePopup"] = OnHidePopup;

			// internal state members
			if (OverlappingMode != GarsaVia.Web.UI.SmartLinks.OverlappingMode.Default) htState["OverlappingMode"] = 1;

			states[1] = htState;

			return states;
		}

		public override object LoadViewState(object savedState)
		{
			// Expects the two-slot array written by SaveViewState; any other shape fails on the
			// casts.
			object[] state = (object[]) savedState;
			
			Hashtable htState = (Hashtable) (state[1]);

			// read global state management fields
			object st = htState["PopupVAlign"];
			if (st != null) PopupVAlign = (MenuLink.VAlign) st;

			st = htState["PopupAlign"];
			if (st != null) PopupAlign = (MenuLink.Align) st;

			st = htState["OnShowPopup"];
			if (st != null) OnShowPopup = (string) st;

			st = htState["OnHidePopup"];
			if (st != null) OnHidePopup = (string) st;

			// internal state
			st = htState["OverlappingMode"];
			// The stored value is not read: a present key always restores Windowed, and an absent
			// one leaves the current mode.
			if (st != null) OverlappingMode = OverlappingMode.Windowed;

			// This class's values are set before the base state is loaded, and the base call's
			// result is what gets returned.
			return base.LoadViewState(state[0]);
		}

		//-------- Properties -------------------------------------------------

		private OverlappingMode overlappingMode = OverlappingMode.Default;
		public OverlappingMode OverlappingMode
		{
			get { return overlappingMode;}
			set { overlappingMode = value; }
		}

		private string onShowPopup = null;
		public string OnShowPopup
		{
			get { return onShowPopup;}
			set { onShowPopup = value; }
		}

		private string onHidePopup = null;
		public string OnHidePopup
		{
			get { return onHidePopup; }
			set { onHidePopup = value; }
		}

		/// <summary>
		/// Has no field of its own; the value is the root node's, so it is the same value seen
		/// through RootNode.PopupVAlign.
		/// </summary>
		public MenuLink.VAlign PopupVAlign
		{
			get {return RootNode.PopupVAlign;}
			set {RootNode.PopupVAlign = value;}
		}

		public MenuLink.Align PopupAlign
		{
			get {return RootNode.PopupAlign;}
			set {RootNode.PopupAlign = value;}
		}

		public class RootMenuLinkNode : MenuLinkNode
		{
			/// <summary>
			/// The root has no parent, which is why null goes to the base constructor.
			/// </summary>
			public RootMenuLinkNode(IMenuLinkCore core) : base(core, null) {}
		}

		/// <summary>
		/// Names of data fields that OnNodeDataBound looks up on every bound node; a null or empty
		/// name skips that setting.
		/// </summary>
		private string popupVAlignField = null;

		public string PopupVAlignField
		{
			get {return popupVAlignField;}
			set {popupVAlignField = value;}
		}

		private string popupAlignField = null;

		public string PopupAlignField
		{
			get {return popupAlignField;}
			set {popupAlignField = value;}
		}

		private string layoutManagerField = null;

		public string LayoutManagerField
		{
			get {return layoutManagerField;}
			set {layoutManagerField = value;}
		}

		/// <summary>
		/// Kept on the root node like the popup alignment; MenuLinkNode.LayoutManager lets a
		/// virtual root without its own manager fall back to it.
		/// </summary>
		public MenuLink.ILayoutManager LayoutManager
		{
			get {return RootNode.LayoutManager;}
			set {RootNode.LayoutManager = value;}
		}

		//-------- Overriden binding methods ----------------------------------

		protected override void OnNodeDataBound(IHierarchicalLinkNode node)
		{
			// xlat main MenuLink-specific fields
			IMenuLinkNode itemNode =  (IMenuLinkNode) node;

			// Each setting is read only when its field name is set and the node returns a non-null
			// value; the base binding runs after all of them.
			if (WidthField != null && WidthField != String.Empty)
			{
				// The value is cast to string, so a field yielding another type throws
				// InvalidCastException here rather than reaching Parse.
				string widthStr = (string) node.GetValue(WidthField, null, false);
				
				if (widthStr != null)
				{
					try
					{
						itemNode.Width = Int32.Parse(widthStr);
					}
					catch 
					{
						// Any Parse failure, such as "12px" or a number beyond Int32 range,
						// surfaces as this ArgumentException without the original exception; "120"
						// gives Width 120.
						throw new ArgumentException("Invalid Width value");
					}
				}
			}

			if (HeightField != null && HeightField != String.Empty)
			{
				string heightStr = (string) node.GetValue(HeightField, null, false);
				
				if (heightStr != null)
				{
					try
					{
						itemNode.Height = Int32.Parse(heightStr);
					}
					catch 
					{
						throw new ArgumentException("Invalid Height value");
					}
				}
			}

			// layout manager
			if (LayoutManagerField != null && LayoutManagerField != String.Empty)
			{
				string lmTypeName = (string) node.GetValue(LayoutManagerField, null, false);
				
				if (lmTypeName != null)
				{
					// Passing true makes an unresolvable name throw here instead of returning
					// null; the type also needs a public parameterless constructor, or
					// GetConstructor returns null and the Invoke call fails. Each bound node gets
					// its own new instance.
					Type t = Type.GetType(lmTypeName, true);
					
					ConstructorInfo ci = t.GetConstructor(new Type[0]);
					MenuLink.ILayoutManager lm = (MenuLink.ILayoutManager) ci.Invoke(new object[0]);

					itemNode.LayoutManager = lm;
				}
			}

			// popup align
			if (PopupAlignField != null && PopupAlignField != String.Empty)
			{
				string popupAlignStr = (string) node.GetValue(PopupAlignField, null, false);
				// Enum.Parse here is case-sensitive and accepts member names or numeric strings;
				// any other text throws ArgumentException.
				if (popupAlignStr != null)
				    itemNode.PopupAlign = (MenuLink.Align) Enum.Parse(typeof(MenuLink.Align), popupAlignStr);
			}

			// popup vertical align
			if (PopupVAlignField != null && PopupVAlignField != String.Empty)
			{
				string popupVAlignStr = (string) node.GetValue(PopupVAlignField, null, false);
				if (popupVAlignStr != null)
				    itemNode.PopupVAlign = (MenuLink.VAlign) Enum.Parse(typeof(MenuLink.VAlign), popupVAlignStr);
			}

			// data bind base members
			base.OnNodeDataBound(node);
		}

		//-------- Dynamic Properties -----------------------------------------

		private string widthField = null;

		public string WidthField
		{
			get {return widthField;}
			set {widthField = value;}
		}

		private string heightField = null;

		public string HeightField
		{
			get {return heightField;}
			set {heightField = value;}
		}

		//---------------------------------------------------------------------
		protected override ClientSideObjectImpl CreateClientSideObject()
		{
			return new ClientSideObjectImpl("slm", this);
		}

		//---------------------------------------------------------------------

		private bool omitPressed = false;

		public bool OmitPressed
		{
			get { return omitPressed;}
			set { omitPressed = value; }
		}

		/// <summary>
		/// Narrows the base root node to IMenuLinkNode; the cast holds because CreateRootNode
		/// returns a RootMenuLinkNode.
		/// </summary>
		public IMenuLinkNode RootNode
		{
			get {return (IMenuLinkNode) base.RootNode;}
		}

		//-------- Constructor ------------------------------------------------

		public MenuLinkCore(HttpContext httpContext, Control control, IMenuLink link, CreateHierarchicalLinkNodeDelegate nodeFactory) 
			: base(httpContext, control, link, nodeFactory)
		{
			// turn on RichDHTML mode
			EnableRichDHTML = true;
		}

		protected override IHierarchicalLinkNode CreateRootNode()
		{
			return new RootMenuLinkNode(this);
		}
	}

	//=========[ NODE CLASS ]============================================
	public class MenuLinkNode : HierarchicalLinkNode, IMenuLinkNode
	{
		/// <summary>
		/// Starts from the dictionary the base class returns and adds only settings that differ
		/// from their defaults, so Load treats a missing key as keeping the current value.
		/// </summary>
		public override object Save()
		{
			IDictionary state = (IDictionary) base.Save();

			// Only the type's assembly-qualified name is stored. Load rebuilds a fresh instance
			// through the parameterless constructor, so no instance state survives the round trip.
			if (LayoutManager != null)
				state["LayoutManager"] = LayoutManager.GetType().AssemblyQualifiedName;

			// -1 marks an unset size, so it is never written, and a node loaded without the key
			// keeps -1.
			if (Width != -1)
				state["Width"] = Width;

			if (Height != -1)
				state["Height"] = Height;

			if (PopupVAlign != MenuLink.VAlign.Inherited) state["PopupVAlign"] = PopupVAlign;
			if (PopupAlign != MenuLink.Align.Inherited) state["PopupAlign"] = PopupAlign;

			return state;
		}

		public override void Load(object data)
		{
			// The base class loads first from the same dictionary; the keys read below sit next to
			// its own.
			base.Load (data);

			IDictionary state = (IDictionary) data;

			object stateObj = state["LayoutManager"];
			if (stateObj != null)
			{
				// Without throwOnError this returns null for a name it cannot resolve; Save stores
				// the assembly-qualified name, so a type of any assembly resolves.
				Type t = Type.GetType((string) stateObj);

				ConstructorInfo ci = t.GetConstructor(new Type[0]);
				LayoutManager = (MenuLink.ILayoutManager) ci.Invoke(new object[0]);
			}

			// Values come back as the boxed int and enum values Save wrote, so these unboxing
			// casts match the stored types.
			stateObj = state["Width"];
			if (stateObj != null)
				Width = (int) stateObj;

			stateObj = state["Height"];
			if (stateObj != null)
				Height = (int) stateObj;

			stateObj = state["PopupVAlign"];
			if (stateObj != null) PopupVAlign = (MenuLink.VAlign) stateObj;

			stateObj = state["PopupAlign"];
			if (stateObj != null) PopupAlign = (MenuLink.Align) stateObj;
		}

		private MenuLink.VAlign popupVAlign = MenuLink.VAlign.Inherited;
		public MenuLink.VAlign PopupVAlign
		{
			get {return popupVAlign;}
			set {popupVAlign = value;}
		}

		private MenuLink.Align popupAlign = MenuLink.Align.Inherited;
		public MenuLink.Align PopupAlign
		{
			get {return popupAlign;}
			set {popupAlign = value;}
		}

		private MenuLink.ILayoutManager layoutManager = null;
		public MenuLink.ILayoutManager LayoutManager
		{
			get 
			{
				// Falls back to the root's manager only for a node with no manager of its own, an
				// owner, and that is the owner's virtual root but not its root; every other node
				// returns its own field, which may be null.
				if (layoutManager == null 
					&& Owner != null && (object) Owner.RootNode != this && (object) Owner.VirtualRoot == this) 
					return ((IMenuLinkNode) Owner.RootNode).LayoutManager;

				return layoutManager;
			}
			set {layoutManager = value;}
		}

		//-------------------------------------------------------------------------------------

		private int width = -1;
		/// <summary>
		/// -1 means no size was given, and Save skips a size still at -1.
		/// </summary>
		private int height = -1;

		public MenuLinkNode(IMenuLinkCore core, IHierarchicalLinkNode parent) : base(core, parent)
		{}

		public IMenuLink Owner
		{
			get {return (IMenuLink) base.Owner;}
		}

		public int Width
		{
			get {return width;}
			set {width = value;}
		}

		public int Height
		{
			get {return height;}
			set {height = value;}
		}
	}

	//===============[ DATA CLASSES ]=========================================
	public class MenuLinkTemplateDesc
	{
		/// <summary>
		/// Set once by the constructor and exposed only through getters, so an instance never
		/// changes after creation.
		/// </summary>
		ITemplate template;
		MenuLink.NodeKind kind;
		MenuLink.NodeType type;
		MenuLink.NodeState state;

		public MenuLinkTemplateDesc(ITemplate template, MenuLink.NodeKind kind,  MenuLink.NodeType type, MenuLink.NodeState state)
		{
			this.template = template;
			this.kind = kind;
			this.type = type;
			this.state = state;
		}

		public ITemplate Template
		{
			get {return template;}
		}

		public MenuLink.NodeKind Kind
		{
			get {return kind;}
		}

		public MenuLink.NodeType Type
		{
			get {return type;}
		}

		public MenuLink.NodeState State
		{
			get {return state;}
		}
	}
}
