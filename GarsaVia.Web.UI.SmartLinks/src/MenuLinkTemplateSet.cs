/*
 * Holds one group of ITemplate bodies and layout values for a MenuLink control. The group is
 * declared as nested markup and never renders anything itself. Every template, Size, delegate and
 * Type property passes straight through to a private MenuLinkTemplatesSetImpl, which does the
 * storing and the enumerating. During OnInit the set finds its MenuLink control, either by the id
 * held in the MenuLink property or by scanning the naming container's direct children, and then
 * stores itself in that control's Templates indexer under CustomType. The constructor turns off
 * view state, visibility and child-control creation, so registration is the set's only effect on
 * the page.
 */
#region

using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.Caching;
using System.Web.UI;
using System.Web.UI.WebControls;

#endregion

namespace GarsaVia.Web.UI.SmartLinks
{
    #region Menu Link Templates

    /// <summary>
    /// ParseChildren(true) makes the page parser treat nested elements as property values, so each
    /// nested element whose name matches a template property fills that property instead of
    /// becoming a child control. PersistChildren(false) matches that for the designer, and
    /// ToolboxItem(false) keeps the class off the toolbox. The IEnumerable implementation is
    /// supplied entirely by templateSetImpl.
    /// </summary>
    [ParseChildren(true), PersistChildren(false), ToolboxItem(false)]
    public class MenuLinkTemplateSet : WebControl, IMenuLinkTemplateSet, IEnumerable, INamingContainer
    {
        /// <summary>
        /// Id of the target MenuLink within this control's naming container. A null or empty value
        /// switches the lookup in MenuLinkControl to a scan by type.
        /// </summary>
        private string menuLink;
        /// <summary>
        /// Cached lookup result. It is filled on the first read of MenuLinkControl that finds
        /// something, or by the setter. While it is null, every read repeats the lookup.
        /// </summary>
        private IMenuLink menuLinkControl;

        /// <summary>
        /// Backing store for all forwarded properties. It is assigned only in the constructor and
        /// never replaced, so the forwarding members dereference it without null checks.
        /// </summary>
        private MenuLinkTemplatesSetImpl templateSetImpl;
        /// <summary>
        /// Key that OnInit uses when storing this set in MenuLink.Templates. It is read once, at
        /// Init, so only the value present at that moment matters.
        /// </summary>
        private string customType;

        /// <summary>
        /// Forwards straight to templateSetImpl. This class neither validates nor stores the value
        /// itself.
        /// </summary>
        public TemplateSetType Type
        {
            get
            {
                return templateSetImpl.Type;
            }
            set
            {
                templateSetImpl.Type = value;
            }
        }

        /// <summary>
        /// Enumeration is whatever templateSetImpl yields. A foreach over a MenuLinkTemplateSet
        /// therefore walks the impl's contents, not any child controls (this set has none).
        /// </summary>
        public IEnumerator GetEnumerator()
        {
            return templateSetImpl.GetEnumerator();
        }
        /// <summary>
        /// Sets up the control as a pure data holder. It carries no view state, has no visible
        /// output and has no child-control build step. Only the Init-time registration connects it
        /// to the page.
        /// </summary>
        public MenuLinkTemplateSet()
        {
            // Both lookup fields start null, so the first read of MenuLinkControl performs a
            // search unless the setter was used first.
            menuLink = null;
            menuLinkControl = null;

            // The impl is created here so that the parser can assign template and size properties
            // right after construction, before any lifecycle event runs.
            templateSetImpl = new MenuLinkTemplatesSetImpl();

            customType = String.Empty;

            // Values come from markup on every request. Turning off view state means nothing about
            // this set round-trips between requests.
            this.EnableViewState = false;
            // The framework does not call Render for invisible controls. Init still runs
            // regardless of Visible, and Init is where registration happens, so hiding the set
            // does not stop it from working.
            this.Visible = false;

            // Marking children as already created makes EnsureChildControls skip
            // CreateChildControls. The template bodies are never instantiated inside this control.
            this.ChildControlsCreated = true;
        }

        /// <summary>
        /// This is a no-op. Even a direct call builds no controls, so the templates held here are
        /// only ever instantiated elsewhere, into containers created by whichever code reads the
        /// set.
        /// </summary>
        protected override void CreateChildControls()
        {
            return;
        }

        /// <summary>
        /// Registers the set with its MenuLink. This has to happen at Init because the set is
        /// invisible and does no other work later in the lifecycle. If the target cannot be found,
        /// the set stays unattached and nothing reports it.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            // The base call raises the Init event first, so handlers attached to this control run
            // before the set stores itself in the MenuLink.
            base.OnInit(e);

            // The local variable hides the string field of the same name within this method. The
            // field keeps its id value. The explicit cast requires the found IMenuLink to actually
            // be a MenuLink: a null result passes through, but a different IMenuLink
            // implementation throws InvalidCastException here.
            MenuLink menuLink = (MenuLink)MenuLinkControl;
            // A missing target simply skips registration. The indexer assignment below then stores
            // this instance under the current CustomType value.
            if (menuLink != null)
                menuLink.Templates[CustomType] = this;
        }

        /// <summary>
        /// Writes nothing. Even if Visible were later set to true, the set would emit no markup, so
        /// page output never depends on its contents directly.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            return;
        }

        /// <summary>
        /// Plain string id with no validation. Once MenuLinkControl has cached a control, changing
        /// this value no longer affects the lookup, because the cache is checked first.
        /// </summary>
        public string MenuLink
        {
            get { return menuLink; }
            set { menuLink = value; }
        }

        /// <summary>
        /// Resolves the MenuLink that this set belongs to, and caches it once a lookup succeeds. It
        /// reads NamingContainer, so the control must already be in the page's control tree;
        /// otherwise NamingContainer is null and the access fails.
        /// </summary>
        public IMenuLink MenuLinkControl
        {
            get
            {
                // Only a null cache triggers a search. A failed search leaves the field null, so
                // each later read searches again rather than remembering the failure.
                if (menuLinkControl == null)
                {
                    // A non-empty id takes priority over the type scan. An empty string is treated
                    // the same as null, which means an unset MenuLink attribute falls through to
                    // the scan.
                    if (menuLink != null && menuLink != String.Empty)
                    {
                        // FindControl searches the naming container's id scope and returns null
                        // when nothing matches. The explicit cast throws InvalidCastException if
                        // the id names a control that does not implement IMenuLink.
                        menuLinkControl = (IMenuLink)this.NamingContainer.FindControl(menuLink);
                    }
                    else
                    {
                        // The scan covers only the naming container's direct Controls, in order,
                        // and the first IMenuLink wins. For example, with children Literal,
                        // MenuLink A, MenuLink B, the result is A. A MenuLink nested inside a
                        // Panel would not be found.
                        foreach (Control c in this.NamingContainer.Controls)
                        {
                            // The as-cast assigns the field on every iteration. With no match, the
                            // last assignment is null, which leaves the cache empty and lets a
                            // later read try again.
                            menuLinkControl = c as IMenuLink;
                            if (menuLinkControl != null)
                                break;
                        }
                    }
                }

                // Returns null when no lookup succeeded. OnInit treats that as "no target" and
                // skips registration.
                return menuLinkControl;
            }
            // An explicit assignment bypasses the lookup entirely. If it is set before Init, the
            // set registers with that control whatever MenuLink says. Assigning null re-enables
            // the search on the next read.
            set
            {
                menuLinkControl = value;
            }
        }

        /// <summary>
        /// Size is a struct, so the getter hands back a copy. Changing one dimension means
        /// assigning a whole new Size: for example, writing PopupSizeOffset.Width = 5 on this
        /// property does not compile.
        /// </summary>
        public Size PopupSizeOffset
        {
            get
            {
                // The stored value lives only in the impl. Nothing in this class adjusts or
                // combines it with the other offsets.
                return templateSetImpl.PopupSizeOffset;
            }
            set
            {
                templateSetImpl.PopupSizeOffset = value;
            }
        }

        /// <summary>
        /// Holds a GetSizeDelegate reference for the impl. This class stores and returns it but
        /// never invokes it. Any callback logic belongs to whatever code reads the set.
        /// </summary>
        public GetSizeDelegate PopupOffset
        {
            get
            {
                // Returns exactly what the impl holds, including null if nothing was ever assigned
                // through this property or elsewhere.
                return templateSetImpl.PopupOffset;
            }
            set
            {
                templateSetImpl.PopupOffset = value;
            }
        }

        /// <summary>
        /// A separate delegate slot from PopupOffset with the same delegate type. Assigning one
        /// does not affect the other, since each maps to its own impl member.
        /// </summary>
        public GetSizeDelegate ChildPopupOffset
        {
            get
            {
                return templateSetImpl.ChildPopupOffset;
            }
            set
            {
                templateSetImpl.ChildPopupOffset = value;
            }
        }

        /// <summary>
        /// Another GetSizeDelegate slot, passed through unchanged. Like the other delegate
        /// properties, it is not involved in registration and does not need to be set before Init.
        /// </summary>
        public GetSizeDelegate CalcSizeOffset
        {
            get
            {
                return templateSetImpl.CalcSizeOffset;
            }
            set
            {
                templateSetImpl.CalcSizeOffset = value;
            }
        }

        /// <summary>
        /// Delegate of type GetIntegerDelegate rather than GetSizeDelegate. It is stored in the
        /// impl as given, with no default supplied by this class.
        /// </summary>
        public GetIntegerDelegate CalcNodeWidth
        {
            get
            {
                return templateSetImpl.CalcNodeWidth;
            }
            set
            {
                templateSetImpl.CalcNodeWidth = value;
            }
        }

        /// <summary>
        /// The counterpart slot to CalcNodeWidth, with the same delegate type and the same
        /// pass-through storage.
        /// </summary>
        public GetIntegerDelegate CalcNodeHeight
        {
            get
            {
                return templateSetImpl.CalcNodeHeight;
            }
            set
            {
                templateSetImpl.CalcNodeHeight = value;
            }
        }

        /// <summary>
        /// The key that OnInit uses in MenuLink.Templates. It must be set before Init, normally
        /// from markup, to take effect. Changing it afterwards does not move or re-register the
        /// set.
        /// </summary>
        public string CustomType
        {
            get { return customType; }
            set { customType = value; }
        }

        /// <summary>
        /// Size forwarded to the impl. As with PopupSizeOffset, the getter returns a copy, so
        /// callers must assign a complete Size to change it.
        /// </summary>
        public Size PopupContainerOffset
        {
            get
            {
                return templateSetImpl.PopupContainerOffset;
            }
            set
            {
                templateSetImpl.PopupContainerOffset = value;
            }
        }

        /// <summary>
        /// Independent Size slot beside PopupContainerOffset. The two are never combined in this
        /// class.
        /// </summary>
        public Size PopupContainerSizeOffset
        {
            get
            {
                return templateSetImpl.PopupContainerSizeOffset;
            }
            set
            {
                templateSetImpl.PopupContainerSizeOffset = value;
            }
        }

        /// <summary>
        /// TemplateContainer types the Container object inside data-binding expressions in this
        /// template as MenuLink.INodeTemplateContainer. InnerProperty persists the template as a
        /// nested element, and Browsable(false) hides it from the property grid. Every template
        /// property below carries the same three attributes.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate PopupContainer
        {
            get
            {
                // Returns whatever the parser or code last assigned through this property or the
                // impl. An element omitted from markup leaves the impl's own value in place.
                return templateSetImpl.PopupContainer;
            }
            set
            {
                // The parser calls this setter when it meets a nested element with this property's
                // name. Assignment order follows the element order in markup.
                templateSetImpl.PopupContainer = value;
            }
        }

        /// <summary>
        /// Opens a block of four properties whose names end in Normal, Active, Selected and
        /// ActiveSelected. The same four-suffix pattern repeats for every Leaf and Branch family
        /// down to TailTopLevelBranchNode, each member mapping to the impl member of the same name.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeNormal
        {
            get
            {
                return templateSetImpl.LeafNodeNormal;
            }
            set
            {
                templateSetImpl.LeafNodeNormal = value;
            }
        }

        /// <summary>
        /// The markup element name must match the property name exactly for the parser to route the
        /// template here. A misspelled element would not reach this setter.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeActive
        {
            get
            {
                return templateSetImpl.LeafNodeActive;
            }
            set
            {
                templateSetImpl.LeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeSelected
        {
            get
            {
                return templateSetImpl.LeafNodeSelected;
            }
            set
            {
                templateSetImpl.LeafNodeSelected = value;
            }
        }

        /// <summary>
        /// The last of the four plain Leaf suffixes. Each is a separate impl member, so leaving
        /// this one unset does not copy any other Leaf template into it here.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.LeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.LeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The Branch family repeats the four suffixes used by the Leaf family, again as straight
        /// pass-throughs to same-named impl members.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeNormal
        {
            get
            {
                return templateSetImpl.BranchNodeNormal;
            }
            set
            {
                templateSetImpl.BranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeActive
        {
            get
            {
                return templateSetImpl.BranchNodeActive;
            }
            set
            {
                templateSetImpl.BranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeSelected
        {
            get
            {
                return templateSetImpl.BranchNodeSelected;
            }
            set
            {
                templateSetImpl.BranchNodeSelected = value;
            }
        }

        /// <summary>
        /// Completes the plain Branch block. None of these setters validates or clones the
        /// ITemplate, so the impl receives the same reference the parser built.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.BranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.BranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// TopLevel variants start here. There are four for Leaf and then four for Branch,
        /// following the same suffix order.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelLeafNodeNormal
        {
            get
            {
                return templateSetImpl.TopLevelLeafNodeNormal;
            }
            set
            {
                templateSetImpl.TopLevelLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelLeafNodeActive
        {
            get
            {
                return templateSetImpl.TopLevelLeafNodeActive;
            }
            set
            {
                templateSetImpl.TopLevelLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelLeafNodeSelected
        {
            get
            {
                return templateSetImpl.TopLevelLeafNodeSelected;
            }
            set
            {
                templateSetImpl.TopLevelLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TopLevelLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TopLevelLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The four TopLevelBranchNode properties follow the same pattern as TopLevelLeafNode, each
        /// backed by its own impl member.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelBranchNodeNormal
        {
            get
            {
                return templateSetImpl.TopLevelBranchNodeNormal;
            }
            set
            {
                templateSetImpl.TopLevelBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelBranchNodeActive
        {
            get
            {
                return templateSetImpl.TopLevelBranchNodeActive;
            }
            set
            {
                templateSetImpl.TopLevelBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelBranchNodeSelected
        {
            get
            {
                return templateSetImpl.TopLevelBranchNodeSelected;
            }
            set
            {
                templateSetImpl.TopLevelBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TopLevelBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TopLevelBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TopLevelBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The Single-prefixed properties repeat the Leaf and Branch quartets under the Single
        /// prefix. Each property reads and writes only its own impl member.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeNormal
        {
            get
            {
                return templateSetImpl.SingleLeafNodeNormal;
            }
            set
            {
                templateSetImpl.SingleLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeActive
        {
            get
            {
                return templateSetImpl.SingleLeafNodeActive;
            }
            set
            {
                templateSetImpl.SingleLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeSelected
        {
            get
            {
                return templateSetImpl.SingleLeafNodeSelected;
            }
            set
            {
                templateSetImpl.SingleLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.SingleLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.SingleLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The SingleBranchNode quartet, structured the same way as SingleLeafNode above it.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeNormal
        {
            get
            {
                return templateSetImpl.SingleBranchNodeNormal;
            }
            set
            {
                templateSetImpl.SingleBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeActive
        {
            get
            {
                return templateSetImpl.SingleBranchNodeActive;
            }
            set
            {
                templateSetImpl.SingleBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeSelected
        {
            get
            {
                return templateSetImpl.SingleBranchNodeSelected;
            }
            set
            {
                templateSetImpl.SingleBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.SingleBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.SingleBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The SingleTopLevel block combines both prefixes and gives eight more properties: four
        /// Leaf, then four Branch.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelLeafNodeNormal
        {
            get
            {
                return templateSetImpl.SingleTopLevelLeafNodeNormal;
            }
            set
            {
                templateSetImpl.SingleTopLevelLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelLeafNodeActive
        {
            get
            {
                return templateSetImpl.SingleTopLevelLeafNodeActive;
            }
            set
            {
                templateSetImpl.SingleTopLevelLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelLeafNodeSelected
        {
            get
            {
                return templateSetImpl.SingleTopLevelLeafNodeSelected;
            }
            set
            {
                templateSetImpl.SingleTopLevelLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.SingleTopLevelLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.SingleTopLevelLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// SingleTopLevelBranchNode quartet. Any choice among these templates happens in code
        /// outside this class; nothing here selects between them.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelBranchNodeNormal
        {
            get
            {
                return templateSetImpl.SingleTopLevelBranchNodeNormal;
            }
            set
            {
                templateSetImpl.SingleTopLevelBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelBranchNodeActive
        {
            get
            {
                return templateSetImpl.SingleTopLevelBranchNodeActive;
            }
            set
            {
                templateSetImpl.SingleTopLevelBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelBranchNodeSelected
        {
            get
            {
                return templateSetImpl.SingleTopLevelBranchNodeSelected;
            }
            set
            {
                templateSetImpl.SingleTopLevelBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleTopLevelBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.SingleTopLevelBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.SingleTopLevelBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The Head-prefixed block repeats the same eight-property layout. The prefix is used only
        /// as part of the member name shared with the impl.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeNormal
        {
            get
            {
                return templateSetImpl.HeadLeafNodeNormal;
            }
            set
            {
                templateSetImpl.HeadLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeActive
        {
            get
            {
                return templateSetImpl.HeadLeafNodeActive;
            }
            set
            {
                templateSetImpl.HeadLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeSelected
        {
            get
            {
                return templateSetImpl.HeadLeafNodeSelected;
            }
            set
            {
                templateSetImpl.HeadLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.HeadLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.HeadLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// HeadBranchNode quartet, forwarding like every other template property in this class.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeNormal
        {
            get
            {
                return templateSetImpl.HeadBranchNodeNormal;
            }
            set
            {
                templateSetImpl.HeadBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeActive
        {
            get
            {
                return templateSetImpl.HeadBranchNodeActive;
            }
            set
            {
                templateSetImpl.HeadBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeSelected
        {
            get
            {
                return templateSetImpl.HeadBranchNodeSelected;
            }
            set
            {
                templateSetImpl.HeadBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.HeadBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.HeadBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// HeadTopLevel block with eight properties, again Leaf first and then Branch.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelLeafNodeNormal
        {
            get
            {
                return templateSetImpl.HeadTopLevelLeafNodeNormal;
            }
            set
            {
                templateSetImpl.HeadTopLevelLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelLeafNodeActive
        {
            get
            {
                return templateSetImpl.HeadTopLevelLeafNodeActive;
            }
            set
            {
                templateSetImpl.HeadTopLevelLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelLeafNodeSelected
        {
            get
            {
                return templateSetImpl.HeadTopLevelLeafNodeSelected;
            }
            set
            {
                templateSetImpl.HeadTopLevelLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.HeadTopLevelLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.HeadTopLevelLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// HeadTopLevelBranchNode quartet. Setting these has no effect until the set is registered
        /// at Init and a reader fetches them.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelBranchNodeNormal
        {
            get
            {
                return templateSetImpl.HeadTopLevelBranchNodeNormal;
            }
            set
            {
                templateSetImpl.HeadTopLevelBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelBranchNodeActive
        {
            get
            {
                return templateSetImpl.HeadTopLevelBranchNodeActive;
            }
            set
            {
                templateSetImpl.HeadTopLevelBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelBranchNodeSelected
        {
            get
            {
                return templateSetImpl.HeadTopLevelBranchNodeSelected;
            }
            set
            {
                templateSetImpl.HeadTopLevelBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadTopLevelBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.HeadTopLevelBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.HeadTopLevelBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The Tail-prefixed block mirrors the Head block member for member, with eight properties.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeNormal
        {
            get
            {
                return templateSetImpl.TailLeafNodeNormal;
            }
            set
            {
                templateSetImpl.TailLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeActive
        {
            get
            {
                return templateSetImpl.TailLeafNodeActive;
            }
            set
            {
                templateSetImpl.TailLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeSelected
        {
            get
            {
                return templateSetImpl.TailLeafNodeSelected;
            }
            set
            {
                templateSetImpl.TailLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TailLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TailLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// TailBranchNode quartet, each backed by its own impl member.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeNormal
        {
            get
            {
                return templateSetImpl.TailBranchNodeNormal;
            }
            set
            {
                templateSetImpl.TailBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeActive
        {
            get
            {
                return templateSetImpl.TailBranchNodeActive;
            }
            set
            {
                templateSetImpl.TailBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeSelected
        {
            get
            {
                return templateSetImpl.TailBranchNodeSelected;
            }
            set
            {
                templateSetImpl.TailBranchNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TailBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TailBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// TailTopLevel block with eight properties, following the same Leaf-then-Branch order.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelLeafNodeNormal
        {
            get
            {
                return templateSetImpl.TailTopLevelLeafNodeNormal;
            }
            set
            {
                templateSetImpl.TailTopLevelLeafNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelLeafNodeActive
        {
            get
            {
                return templateSetImpl.TailTopLevelLeafNodeActive;
            }
            set
            {
                templateSetImpl.TailTopLevelLeafNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelLeafNodeSelected
        {
            get
            {
                return templateSetImpl.TailTopLevelLeafNodeSelected;
            }
            set
            {
                templateSetImpl.TailTopLevelLeafNodeSelected = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelLeafNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TailTopLevelLeafNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TailTopLevelLeafNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// TailTopLevelBranchNode quartet. These are the last members that use the four-suffix
        /// pattern.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelBranchNodeNormal
        {
            get
            {
                return templateSetImpl.TailTopLevelBranchNodeNormal;
            }
            set
            {
                templateSetImpl.TailTopLevelBranchNodeNormal = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelBranchNodeActive
        {
            get
            {
                return templateSetImpl.TailTopLevelBranchNodeActive;
            }
            set
            {
                templateSetImpl.TailTopLevelBranchNodeActive = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelBranchNodeSelected
        {
            get
            {
                return templateSetImpl.TailTopLevelBranchNodeSelected;
            }
            set
            {
                templateSetImpl.TailTopLevelBranchNodeSelected = value;
            }
        }

        /// <summary>
        /// Closes the four-suffix section. Everything after this point uses only Normal and
        /// Selected.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailTopLevelBranchNodeActiveSelected
        {
            get
            {
                return templateSetImpl.TailTopLevelBranchNodeActiveSelected;
            }
            set
            {
                templateSetImpl.TailTopLevelBranchNodeActiveSelected = value;
            }
        }

        /// <summary>
        /// The NOSCRIPT-suffixed properties come only in Normal and Selected forms, with no Active
        /// or ActiveSelected. They exist for the plain, Tail, Head and Single prefixes and have no
        /// TopLevel variants.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.LeafNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.LeafNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate LeafNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.LeafNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.LeafNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Branch pair of the NOSCRIPT set, forwarding to the same-named impl members.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.BranchNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.BranchNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate BranchNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.BranchNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.BranchNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Tail NOSCRIPT block: two Leaf and two Branch properties, Normal then Selected.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.TailLeafNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.TailLeafNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailLeafNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.TailLeafNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.TailLeafNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Tail Branch NOSCRIPT pair. As with every template property, this class only stores the
        /// reference.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.TailBranchNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.TailBranchNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate TailBranchNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.TailBranchNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.TailBranchNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Head NOSCRIPT block, laid out the same way as the Tail NOSCRIPT block above.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.HeadLeafNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.HeadLeafNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadLeafNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.HeadLeafNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.HeadLeafNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Head Branch NOSCRIPT pair, backed by separate impl members from the Head Branch
        /// templates without the suffix.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.HeadBranchNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.HeadBranchNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate HeadBranchNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.HeadBranchNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.HeadBranchNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Single NOSCRIPT block, the last group of template properties, with the same
        /// Normal/Selected layout.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.SingleLeafNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.SingleLeafNodeNormalNOSCRIPT = value;
            }
        }

        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleLeafNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.SingleLeafNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.SingleLeafNodeSelectedNOSCRIPT = value;
            }
        }

        /// <summary>
        /// Single Branch NOSCRIPT pair. Like all the template properties, it can be read at any
        /// time, but it only matters to the MenuLink once registration at Init has run.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeNormalNOSCRIPT
        {
            get
            {
                return templateSetImpl.SingleBranchNodeNormalNOSCRIPT;
            }
            set
            {
                templateSetImpl.SingleBranchNodeNormalNOSCRIPT = value;
            }
        }

        /// <summary>
        /// The final forwarding property. Adding a new template means adding a matching member to
        /// MenuLinkTemplatesSetImpl and a property here with the same three attributes.
        /// </summary>
        [TemplateContainer(typeof(MenuLink.INodeTemplateContainer)), PersistenceMode(PersistenceMode.InnerProperty), Browsable(false)]
        public ITemplate SingleBranchNodeSelectedNOSCRIPT
        {
            get
            {
                return templateSetImpl.SingleBranchNodeSelectedNOSCRIPT;
            }
            set
            {
                templateSetImpl.SingleBranchNodeSelectedNOSCRIPT = value;
            }
        }
    }
    #endregion
}
