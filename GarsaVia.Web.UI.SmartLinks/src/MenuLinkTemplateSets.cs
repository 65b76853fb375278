/*
 * Stores template sets under non-empty names and resolves one template for a menu node from its
 * custom type, kind, type and state. GetNodeTemplate picks the set named by the custom type and
 * scans its descriptors for an exact match. If none matches, it relaxes the state, then the kind
 * to Default, then the node type, in nested loops. Each successful result is cached under a
 * composite key, so a repeat call with the same inputs skips the search. When no descriptor
 * matches, an ArgumentException is thrown and nothing is cached.
 */
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Collections;
using System.Collections.Specialized;

namespace GarsaVia.Web.UI.SmartLinks
{
	// cached template resolution
	internal class MenuLinkTemplateSets : DictionaryBase, IMenuLinkTemplateSets
	{
		/// <summary>
		/// Maps a composite lookup key to the template already resolved for it; it is filled only
		/// after a successful search.
		/// </summary>
		private HybridDictionary templatesResolutionMap = new HybridDictionary();

		public IMenuLinkTemplateSet this[string name]
		{
			get{
				// A name with no stored set yields null here, which GetNodeTemplate turns into an
				// ArgumentException.
				return (IMenuLinkTemplateSet)this.Dictionary[name];
			}
			set{
				this.Dictionary[name] = value;
			}
		}

		
		/// <summary>
		/// Runs before DictionaryBase stores an entry, rejecting null or empty names and values
		/// that are not template sets.
		/// </summary>
		protected override void OnValidate(object key, object value)
		{
			string name = key as String;
			if (name == null || name == String.Empty) {
				throw new ArgumentException("Invalid key value");
			}
			IMenuLinkTemplateSet tplSet = value as IMenuLinkTemplateSet;
			if (tplSet == null) {
				throw new ArgumentException("Invalid template set type");
			}
		}

		public ITemplate GetNodeTemplate(string customType, MenuLink.NodeKind kind, 
			MenuLink.NodeType type, MenuLink.NodeState state)
		{
			// Null and empty both select the "Default" set, so they also share cache entries.
			if (customType == null || customType == String.Empty) customType = "Default";
			
			// Parts are joined with a separator that no type, state or kind name holds, so
			// distinct combinations give distinct keys.
			string key = type.ToString() + "|" + state.ToString() + "|" + customType + "|" + kind;
			ITemplate tpl = (ITemplate)templatesResolutionMap[key];
			if (tpl == null) {
				if (templatesResolutionMap.Contains(key)) return null;

				IMenuLinkTemplateSet tplSet = this[customType];
				if (tplSet != null) {
					MenuLink.NodeType myType = type;
					while (true) {
						MenuLink.NodeKind myKind = kind;
						while (true) {
							MenuLink.NodeState myState = state;
							// State falls back ActiveSelected, Selected, Active, Normal, stopping
							// once the state reaches Normal.
							while (true) {
								// The first descriptor in set order that matches state, kind and
								// type exactly wins; break leaves only this foreach.
								foreach (MenuLinkTemplateDesc desc in tplSet) {
									if (desc.State == myState && desc.Kind == myKind && desc.Type == myType) {
										tpl = desc.Template;
										break;
									}
								}

								if (tpl != null || myState == MenuLink.NodeState.Normal) break;

								if (myState == MenuLink.NodeState.ActiveSelected) myState = MenuLink.NodeState.Selected;
								else if (myState == MenuLink.NodeState.Selected) myState = MenuLink.NodeState.Active;
								else if (myState == MenuLink.NodeState.Active) myState = MenuLink.NodeState.Normal;
							}
					
							// Kind falls back once, from the requested kind to Default, and each
							// kind tries the full state chain.
							if (tpl != null || myKind == MenuLink.NodeKind.Default) break;
							myKind = MenuLink.NodeKind.Default;
						}

						// Traced type order: Branch tries Branch, Leaf, TopLevelBranch,
						// TopLevelLeaf; Leaf tries Leaf, TopLevelLeaf; TopLevelBranch tries
						// TopLevelBranch, TopLevelLeaf, Branch, Leaf.
						if (tpl != null) break;

						// From Leaf, only a Leaf node tries TopLevelLeaf and Branch tries
						// TopLevelBranch; other types stop the search.
						if (myType == MenuLink.NodeType.Leaf) {
							if (type == MenuLink.NodeType.Leaf) {
								myType = MenuLink.NodeType.TopLevelLeaf;
							} else if (type == MenuLink.NodeType.Branch) {
								myType = MenuLink.NodeType.TopLevelBranch;
							} else break;
						} else if (myType == MenuLink.NodeType.TopLevelLeaf) {
							if (type == MenuLink.NodeType.TopLevelLeaf) {
								myType = MenuLink.NodeType.Leaf;
							} else if (type == MenuLink.NodeType.TopLevelBranch) {
								myType = MenuLink.NodeType.Branch;
							} else break;
						} else if (myType == MenuLink.NodeType.Branch) {
							myType = MenuLink.NodeType.Leaf;
						} else {
							myType = MenuLink.NodeType.TopLevelLeaf;
						}
					}
				}

				// Reached when the named set is missing or when every state, kind and type
				// fallback found nothing.
				if (tpl == null) {
					throw new ArgumentException(
						"Insuficient templates definition, can't resolve template for node with CustomType=" + customType + 
						", Kind=" + kind + ", Type=" + type + ", State=" + state +
						". Make sure that you have selected template required.");
				}
					
				templatesResolutionMap[key] = tpl;
			}

			return tpl;
		}
	}
}
