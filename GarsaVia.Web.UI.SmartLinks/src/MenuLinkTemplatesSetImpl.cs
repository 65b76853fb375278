/*
 * Holds the templates and layout settings that a menu link control draws its nodes from. Each node
 * template is keyed by three values: a node kind (Default, Single, Head, Tail), a node type (Leaf,
 * Branch, TopLevelLeaf, TopLevelBranch) and a state (Normal, Active, Selected, ActiveSelected).
 * Each of the 64 combination properties passes its three fixed values to SetNodeTemplate or
 * GetNodeTemplate, which keep one MenuLinkTemplateDesc per combination in a single ListDictionary.
 * Enumerating the set yields those descriptors, so only combinations given a non-null template
 * appear. The NOSCRIPT templates, PopupContainer, the sizes and the offset callbacks are plain
 * stored values kept outside that dictionary.
 */
using System;
using System.Web.UI;
using System.Collections;
using System.Collections.Specialized;

using System.Drawing;

namespace GarsaVia.Web.UI.SmartLinks {
	/// <summary>
	/// Enumeration walks the stored descriptors rather than the property list, so a consumer sees
	/// exactly the combinations that were assigned. Each descriptor is built in SetNodeTemplate
	/// from the template together with its kind, type and state.
	/// </summary>
	public class MenuLinkTemplatesSetImpl : IMenuLinkTemplateSet, IEnumerable {
		/// <summary>
		/// Size.Empty has Width and Height of 0, so an offset left unset is a zero shift in both
		/// directions.
		/// </summary>
		private Size popupContainerOffset = Size.Empty;
		private Size popupContainerSizeOffset = Size.Empty;
		/// <summary>
		/// Null until assigned. It is a single field, not a dictionary entry, so it never shows up
		/// when the set is enumerated.
		/// </summary>
		private ITemplate popupContainer;

		private TemplateSetType type;
		/// <summary>
		/// These are public fields and are also exposed through CalcNodeWidth and CalcNodeHeight,
		/// so writes through either path change the same delegate. Unlike the size callbacks below
		/// they start null, so a caller has to check before invoking them.
		/// </summary>
		public GetIntegerDelegate calcNodeWidth, calcNodeHeight;

		/// <summary>
		/// Plain stored value that starts at zero size; it is read back only through
		/// PopupSizeOffset.
		/// </summary>
		private System.Drawing.Size popupSizeOffset = Size.Empty;
		/// <summary>
		/// The three size callbacks start out pointing at a static method, so they can be invoked
		/// without a null check until a caller replaces them. Assigning null through a property
		/// stores null and does not bring the default back.
		/// </summary>
		private GetSizeDelegate popupOffset = new GetSizeDelegate(GetEmptySize);
		private GetSizeDelegate childPopupOffset = new GetSizeDelegate(GetEmptySize);
		/// <summary>
		/// Backs CalcSizeOffset. Its default is the public DefaultCalcSizeOffset rather than the
		/// private GetEmptySize, so outside code can refer to this default directly. Both methods
		/// return Size.Empty.
		/// </summary>
		private GetSizeDelegate sizeOffset = new GetSizeDelegate(DefaultCalcSizeOffset);

		/// <summary>
		/// Maps the string key built from kind, type and state to a MenuLinkTemplateDesc. Only the
		/// private SetNodeTemplate writes here, and only the 64 combination setters call it, so the
		/// dictionary holds at most 64 entries. A ListDictionary's linear search stays cheap at
		/// that size.
		/// </summary>
		private ListDictionary templates = new ListDictionary ( );

		/// <summary>
		/// Size is a struct, so the getter hands out a copy. Changing Width on the returned value
		/// does not change the value stored in the set; assign a whole new Size instead.
		/// </summary>
		public Size PopupContainerOffset {
			get {
				return popupContainerOffset;
			}
			set {
				popupContainerOffset = value;
			}
		}
		public Size PopupContainerSizeOffset {
			get {
				return popupContainerSizeOffset;
			}
			set {
				popupContainerSizeOffset = value;
			}
		}
		/// <summary>
		/// Setting null clears the container template; the getter then returns null and no node
		/// template entry is touched.
		/// </summary>
		public ITemplate PopupContainer {
			get {
				return popupContainer;
			}
			set {
				popupContainer = value;
			}
		}
		public TemplateSetType Type {
			get {
				return type;
			}
			set {
				type = value;
			}
		}
		/// <summary>
		/// Reads and writes the public calcNodeWidth field directly, so there is no default. The
		/// getter returns null until a delegate is assigned either here or on the field itself.
		/// </summary>
		public GetIntegerDelegate CalcNodeWidth {
			get { return calcNodeWidth; }
			set { calcNodeWidth = value; }
		}
		public GetIntegerDelegate CalcNodeHeight {
			get { return calcNodeHeight; }
			set { calcNodeHeight = value; }
		}
		/// <summary>
		/// Like the other Size values here, it is returned by value and starts as Size.Empty, that
		/// is 0 by 0.
		/// </summary>
		public Size PopupSizeOffset {
			get { return popupSizeOffset; }
			set { popupSizeOffset = value; }
		}

		/// <summary>
		/// Matches GetSizeDelegate's parameter list of node type and kind, so it can seed
		/// popupOffset and childPopupOffset. It ignores both arguments and returns Size.Empty on
		/// every call.
		/// </summary>
		private static Size GetEmptySize ( MenuLink.NodeType type , MenuLink.NodeKind kind ) {
			return Size.Empty;
		}
		/// <summary>
		/// Starts as GetEmptySize until a callback is assigned.
		/// </summary>
		public GetSizeDelegate PopupOffset {
			get { return popupOffset; }
			set { popupOffset = value; }
		}
		/// <summary>
		/// Starts as GetEmptySize until a callback is assigned. It is kept apart from PopupOffset, so
		/// nested popups can be placed differently from popups opened by top-level nodes.
		/// </summary>
		public GetSizeDelegate ChildPopupOffset {
			get { return childPopupOffset; }
			set { childPopupOffset = value; }
		}
		/// <summary>
		/// Ignores both arguments and always returns a zero offset. Its signature fits
		/// GetSizeDelegate; CalcSizeOffset starts out set to it.
		/// </summary>
		public static Size DefaultCalcSizeOffset ( MenuLink.NodeType type , MenuLink.NodeKind kind ) {
			return Size.Empty;
		}
		/// <summary>
		/// Starts as DefaultCalcSizeOffset until a callback is assigned.
		/// </summary>
		public GetSizeDelegate CalcSizeOffset {
			get { return sizeOffset; }
			set { sizeOffset = value; }
		}

		/// <summary>
		/// Yields the MenuLinkTemplateDesc values from the dictionary, not ITemplate objects, so a
		/// foreach over the set must cast to MenuLinkTemplateDesc. Entries cleared by assigning
		/// null are not yielded. Assigning a node template property while a foreach is running
		/// changes the ListDictionary, and its enumerator then throws InvalidOperationException on
		/// the next step.
		/// </summary>
		public IEnumerator GetEnumerator ( ) {
			return templates.Values.GetEnumerator ( );
		}

		/// <summary>
		/// Stores or clears one combination. The key joins the enum names in kind, type, state
		/// order, and GetNodeTemplate builds it the same way; if the two orders ever differed,
		/// every lookup would miss.
		/// </summary>
		private void SetNodeTemplate ( MenuLink.NodeKind kind ,MenuLink.NodeType type , MenuLink.NodeState state , ITemplate template ) {
			// The names are joined with no separator: kind Head, type Branch and state Selected
			// give the key "HeadBranchSelected".
			String key = kind.ToString() + type.ToString ( ) + state.ToString ( );
 
			// A non-null template goes in through the indexer, which adds a new entry or
			// overwrites the existing one, so a key never appears twice. Null removes the key
			// instead, and Remove on a key that is absent does nothing, so clearing a combination
			// that was never set throws nothing.
			if ( template != null ) 
				templates [ key ] = new MenuLinkTemplateDesc ( template , kind , type , state );
			else
				templates.Remove ( key );
		}
		/// <summary>
		/// Returns the stored template or null. It does not fall back to another kind, type or
		/// state: with only LeafNodeNormal set, LeafNodeActive still reads null.
		/// </summary>
		private ITemplate GetNodeTemplate ( MenuLink.NodeKind kind , MenuLink.NodeType type , MenuLink.NodeState state ) {
			String key = kind.ToString ( ) + type.ToString ( ) + state.ToString ( );
			// The ListDictionary indexer returns null for a missing key, and casting null to a
			// class type succeeds, so an unset combination reaches the null check below instead of
			// throwing.
			MenuLinkTemplateDesc desc = (MenuLinkTemplateDesc) templates [ key ];
			if ( desc == null )
				return null;
			return desc.Template;
		}

		#region domain nodes
		/// <summary>
		/// Every node template property in this class carries this TemplateContainer attribute. It
		/// tells the ASP.NET page parser that the template is instantiated in a
		/// MenuLink.INodeTemplateContainer, so data-binding expressions in the markup see Container
		/// typed as that interface. Here kind Default, type Leaf and state Normal are stored under
		/// "DefaultLeafNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal , value );
			}
		}
		/// <summary>
		/// Active and Normal are separate keys, "DefaultLeafActive" and "DefaultLeafNormal", so
		/// setting one never fills in the other.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active , value );
			}
		}
		/// <summary>
		/// Stored under "DefaultLeafSelected"; reading it returns null unless this exact property
		/// was assigned a template.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected , value );
			}
		}
		/// <summary>
		/// ActiveSelected is a state value of its own, not a merge of Active and Selected. Its key
		/// is "DefaultLeafActiveSelected", and setting Active and Selected does not make this
		/// property return anything.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Branch nodes of kind Default use keys such as "DefaultBranchNormal", kept apart from the
		/// leaf entries above. A branch with no template of its own reads null rather than reusing
		/// a leaf template.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Active , value );
			}
		}
		/// <summary>
		/// Key "DefaultBranchSelected". The getter and setter pass the same three enum values; a
		/// property whose two accessors disagreed would read a different key than it writes.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected , value);
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// TopLevelLeaf is a separate node type in the key ("DefaultTopLevelLeafNormal"), so a Leaf
		/// template set above does not serve for it here.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected , value );
			}
		}
		/// <summary>
		/// Key "DefaultTopLevelLeafActiveSelected", the longest combination in the Default group;
		/// it is looked up like any other key.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "DefaultTopLevelBranchNormal". Assigning null here removes only this entry, from
		/// both the getter and enumeration.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TopLevelBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Default , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected , value );
			}
		}
		#endregion


		#region single nodes
		/// <summary>
		/// The Single group repeats the same sixteen type and state pairs with NodeKind.Single, so
		/// every key starts with "Single", for example "SingleLeafNormal". Its entries share the
		/// one dictionary with the Default group but never collide with it, because the kind name
		/// leads each key.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "SingleBranchNormal". A template set here is independent of BranchNodeNormal, even
		/// when both hold the same markup.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected , value);
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "SingleTopLevelLeafNormal"; the top-level types under kind Single are stored and
		/// cleared exactly like the plain Leaf and Branch ones.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "SingleTopLevelBranchNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected , value );
			}
		}
		/// <summary>
		/// Key "SingleTopLevelBranchActiveSelected". Clearing it with null while other Single
		/// entries stay set leaves those entries and their order of enumeration untouched.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleTopLevelBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Single , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected , value );
			}
		}
		#endregion

		#region head nodes
		/// <summary>
		/// The Head group uses NodeKind.Head, so its keys begin with "Head", as in
		/// "HeadLeafNormal". Adding a new combination means adding a property like this one with
		/// matching enum values in both accessors; nothing else in the class has to change for it
		/// to be stored and enumerated.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "HeadBranchNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected , value);
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "HeadTopLevelLeafNormal"; it reads null unless set here, whatever the Default or
		/// Single top-level leaf templates hold.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "HeadTopLevelBranchNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected , value );
			}
		}
		/// <summary>
		/// Key "HeadTopLevelBranchActiveSelected".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadTopLevelBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Head , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected , value );
			}
		}
		#endregion

		#region tail nodes
		/// <summary>
		/// The Tail group uses NodeKind.Tail, so its keys begin with "Tail", as in
		/// "TailLeafNormal", and it follows the same store, overwrite and remove-on-null rules as
		/// the other kinds.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Leaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "TailBranchNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.Branch , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "TailTopLevelLeafNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelLeafNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelLeafNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelLeafNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.Selected , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelLeafNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelLeaf , MenuLink.NodeState.ActiveSelected , value );
			}
		}

		/// <summary>
		/// Key "TailTopLevelBranchNormal".
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelBranchNodeNormal {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Normal , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelBranchNodeActive {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Active , value );
			}
		}
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelBranchNodeSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.Selected , value );
			}
		}
		/// <summary>
		/// Key "TailTopLevelBranchActiveSelected", the last of the 64 dictionary-backed
		/// combinations; the NOSCRIPT properties after it work differently.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailTopLevelBranchNodeActiveSelected {
			get {
				return GetNodeTemplate ( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected );
			}
			set {
				SetNodeTemplate( MenuLink.NodeKind.Tail , MenuLink.NodeType.TopLevelBranch , MenuLink.NodeState.ActiveSelected , value );
			}
		}
		#endregion
		#region no script

		#region domain nodes no script
		/// <summary>
		/// Each NOSCRIPT template lives in its own field, not in the dictionary. It bypasses
		/// SetNodeTemplate, assigning null just stores null, and GetEnumerator never yields it.
		/// Only the Normal and Selected states of Leaf and Branch exist here, with no Active or
		/// top-level variants.
		/// </summary>
		private ITemplate leafNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeNormalNOSCRIPT {
			get { return leafNodeNormalNOSCRIPT; }
			set { leafNodeNormalNOSCRIPT = value; }
		}
		/// <summary>
		/// Stored independently of LeafNodeSelected; setting one does not set the other.
		/// </summary>
		private ITemplate leafNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate LeafNodeSelectedNOSCRIPT {
			get { return leafNodeSelectedNOSCRIPT; }
			set { leafNodeSelectedNOSCRIPT = value; }
		}
		/// <summary>
		/// Null until assigned, with no fallback to BranchNodeNormal.
		/// </summary>
		private ITemplate branchNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeNormalNOSCRIPT {
			get { return branchNodeNormalNOSCRIPT; }
			set { branchNodeNormalNOSCRIPT = value; }
		}
		private ITemplate branchNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate BranchNodeSelectedNOSCRIPT {
			get { return branchNodeSelectedNOSCRIPT; }
			set { branchNodeSelectedNOSCRIPT = value; }
		}
		#endregion

		#region tail nodes no script
		/// <summary>
		/// The Tail NOSCRIPT fields mirror the Default ones: four separate fields covering Leaf and
		/// Branch in the Normal and Selected states.
		/// </summary>
		private ITemplate tailLeafNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeNormalNOSCRIPT {
			get { return tailLeafNodeNormalNOSCRIPT; }
			set { tailLeafNodeNormalNOSCRIPT = value; }
		}
		private ITemplate tailLeafNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailLeafNodeSelectedNOSCRIPT {
			get { return tailLeafNodeSelectedNOSCRIPT; }
			set { tailLeafNodeSelectedNOSCRIPT = value; }
		}
		/// <summary>
		/// Independent of TailBranchNodeNormal in the dictionary; each holds its own template.
		/// </summary>
		private ITemplate tailBranchNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeNormalNOSCRIPT {
			get { return tailBranchNodeNormalNOSCRIPT; }
			set { tailBranchNodeNormalNOSCRIPT = value; }
		}
		private ITemplate tailBranchNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate TailBranchNodeSelectedNOSCRIPT {
			get { return tailBranchNodeSelectedNOSCRIPT; }
			set { tailBranchNodeSelectedNOSCRIPT = value; }
		}
		#endregion

		#region head nodes no script
		/// <summary>
		/// The Head NOSCRIPT fields follow the same four-field pattern; none of them reaches the
		/// templates dictionary.
		/// </summary>
		private ITemplate headLeafNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeNormalNOSCRIPT {
			get { return headLeafNodeNormalNOSCRIPT; }
			set { headLeafNodeNormalNOSCRIPT = value; }
		}
		private ITemplate headLeafNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadLeafNodeSelectedNOSCRIPT {
			get { return headLeafNodeSelectedNOSCRIPT; }
			set { headLeafNodeSelectedNOSCRIPT = value; }
		}
		private ITemplate headBranchNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeNormalNOSCRIPT {
			get { return headBranchNodeNormalNOSCRIPT; }
			set { headBranchNodeNormalNOSCRIPT = value; }
		}
		private ITemplate headBranchNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate HeadBranchNodeSelectedNOSCRIPT {
			get { return headBranchNodeSelectedNOSCRIPT; }
			set { headBranchNodeSelectedNOSCRIPT = value; }
		}
		#endregion

		#region single nodes no script
		/// <summary>
		/// The Single NOSCRIPT fields finish the set; like the others, they are read only through
		/// their own properties.
		/// </summary>
		private ITemplate singleLeafNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeNormalNOSCRIPT {
			get { return singleLeafNodeNormalNOSCRIPT; }
			set { singleLeafNodeNormalNOSCRIPT = value; }
		}
		private ITemplate singleLeafNodeSelectedNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleLeafNodeSelectedNOSCRIPT {
			get { return singleLeafNodeSelectedNOSCRIPT; }
			set { singleLeafNodeSelectedNOSCRIPT = value; }
		}
		private ITemplate singleBranchNodeNormalNOSCRIPT;
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeNormalNOSCRIPT {
			get { return singleBranchNodeNormalNOSCRIPT; }
			set { singleBranchNodeNormalNOSCRIPT = value; }
		}
		private ITemplate singleBranchNodeSelectedNOSCRIPT;
		/// <summary>
		/// Plain field storage: the getter returns exactly what the setter last stored, including
		/// null.
		/// </summary>
		[TemplateContainer( typeof ( MenuLink.INodeTemplateContainer ) )]
		public ITemplate SingleBranchNodeSelectedNOSCRIPT {
			get { return singleBranchNodeSelectedNOSCRIPT; }
			set { singleBranchNodeSelectedNOSCRIPT = value; }
		}
		#endregion
		#endregion
	}
}
