/*
 * Turns a hierarchical link's node tree into client-side script. During pre-render it walks the
 * visible, permitted nodes under VirtualRoot into a tree of NodeDesc descriptors and registers
 * BuildClientSideScripts as a script-block delegate. The flat descriptor list keeps every
 * descendant ahead of its ancestors, with the root appended last, so data binding runs bottom-up
 * and the last entry is always the root. Script generation renders templates and template sets,
 * binds each node's fields, emits one JavaScript constructor per distinct field signature, then
 * writes the whole tree as nested constructor calls.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.Collections;
	using System.Collections.Specialized;
	using System.ComponentModel;
	using System.Reflection;
	using System.IO;
	using System.Security;
	using System.Security.Permissions;
	using System.Text;
	using System.Web;
	using System.Web.Caching;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using GarsaVia.Web.UI.SmartLinks;

	public abstract class DHTMLHierarchicalLink : HierarchicalLink
	{
		protected abstract void LinkExternalScripts();
		protected abstract void OnPreBuildClientSideScripts();
		protected abstract string[] BuildCreateParams(string childsInstance);
		/// <summary>
		/// Called once for each parent whose children were walked, after its hidden children have
		/// been pruned.
		/// </summary>
		protected abstract void CompleteChildDescriptors(NodeDesc parentDesc);

		/// <summary>
		/// These lists are created in OnPreRender only when Template is null; until then the
		/// protected accessors below return null.
		/// </summary>
		private ArrayList templatesDesc = null;
		private ArrayList templateSetsDesc = null;
		private ArrayList nodesDesc = null;

		/// <summary>
		/// Chosen in BuildClientSideScripts as the set with the highest Usage; its Usage is then
		/// set to -1, which each node reads as "omit the template-set argument".
		/// </summary>
		protected TemplateSetDesc defaultTemplateSet = null;


		protected DHTMLHierarchicalLink()
		{
		}


		protected IList NodesDesc { get { return nodesDesc; } }
		protected IList TemplatesDesc { get { return templatesDesc; } }
		protected IList TemplateSetsDesc { get { return templateSetsDesc; } }


		protected abstract class TemplateSetDesc : ClientSideObjectImpl
		{
			private IDHTMLHierarchicalLink owner;
			/// <summary>
			/// Starts at 1; the value -1 is reserved to mark the default set.
			/// </summary>
			private int usage = 1;

			public abstract void Render(HtmlTextWriter writer);

			public TemplateSetDesc(IDHTMLHierarchicalLink owner, string csClassName) : base(csClassName, owner.SmartLinkContext)
			{
				this.owner = owner;
			}

			public int Usage
			{
				get
				{
					return usage;
				}
				set
				{
					usage = value;
				}
			}

			public IDHTMLHierarchicalLink Owner
			{
				get
				{
					return owner;
				}
			}
		}


        protected override void OnPreRender(EventArgs e)
		{
			if (Template == null)
			{
				if (EnableRichDHTML)
				{
					LinkExternalScripts();
				}

				templatesDesc = new ArrayList();
				templateSetsDesc = new ArrayList();
				nodesDesc = new ArrayList();

				bool demandFlag = false;
				// If the root permission demand throws, nothing is built or registered, so this
				// control emits no script block.
				if (EnableSecurity && VirtualRoot != null)
				{
					try
					{
						VirtualRoot.Demand();
					}
					catch
					{
						demandFlag = true;
					}
				}

				if (!demandFlag)
				{
					NodeDesc rootDesc = CreateRootNodeDesc(VirtualRoot);

					// Each descriptor is inserted at index 0 as it is created, so children land
					// before their parents. Example: root with children A (child A1) and B gives
					// [B, A1, A].
					BuildDescriptors(rootDesc, 0, VirtualRoot.Nodes, templatesDesc, templateSetsDesc, nodesDesc);

					// Appended last, so NodesDesc[Count - 1] is the root that
					// BuildClientSideScripts renders the structure from.
					nodesDesc.Add(rootDesc);

					BuildRootNodeDesc(rootDesc);
					
					// The script text is produced by the delegate from the lists filled above, not
					// here.
					SmartLinkContext.RegisterScriptBlock(UniqueID, new GetStringDelegate(BuildClientSideScripts));
				}
			}

			base.OnPreRender (e);
		}



		protected virtual string BuildClientSideScripts()
		{
			if (NodesDesc.Count == 0)
			{
				return "";
			}

			OnPreBuildClientSideScripts();

			// the most used template set becomes the default one
			foreach (TemplateSetDesc setDesc in TemplateSetsDesc)
			{
				if (defaultTemplateSet != null)
				{
					// The strict comparison keeps the first of equally used sets: usages 3, 5, 5
					// select the second set.
					if (defaultTemplateSet.Usage < setDesc.Usage)
					{
						defaultTemplateSet = setDesc;
					}
				}
				else
				{
					defaultTemplateSet = setDesc;
				}
			}

			if (defaultTemplateSet != null)
			{
				// Must happen before any ConstructorIndex is read, because that value is cached
				// with or without the template-set slot.
				defaultTemplateSet.Usage = -1;
			}

			// The default set is still chosen when rich DHTML is off, but no script is written.
			if (!EnableRichDHTML)
			{
				return string.Empty;
			}

			StringBuilder builder = new StringBuilder();
			HtmlTextWriter writer = new HtmlTextWriter(new StringWriter(builder));

			writer.Write(SmartLinkUtils.BeginScript);

			// Templates render before DataBind because TemplateDesc.Render is what fills each
			// template's ClientSideData, which NodeDesc.DataBind reads through OnBindTemplates.
			foreach (TemplateDesc templateDesc in TemplatesDesc)
			{
				templateDesc.Render(writer);
			}

			foreach (TemplateSetDesc setDesc in TemplateSetsDesc)
			{
				setDesc.Render(writer);
			}

			if (!EnableBranchNodes)
			{
				// Removing HRef before DataBind keeps the final ClientSideData loop from binding
				// it for branch nodes.
				foreach (NodeDesc desc in NodesDesc)
				{
					if (desc.Children != null && desc.Children.Count > 0)
					{
						desc.ClientSideData.Remove("HRef");
					}
				}
			}

			foreach (NodeDesc desc in NodesDesc)
			{
				if (desc.Node.NonSelectable)
				{
					desc.ClientSideData.Remove("HRef");
				}

				// List order binds children before parents, so a field a child cannot evaluate and
				// pushes into Parent.ClientSideData is already there when the parent binds.
				desc.DataBind();
			}

			IClientSideScriptingSupport scripting = (IClientSideScriptingSupport)RootContext.GetContext(Context, Page);

			ArrayList preloadFields = new ArrayList();
			// Example: "Icon, ,Image " yields Icon and Image; blank entries are dropped.
			if (PreLoadImageFields != null)
			{
				foreach (string field in PreLoadImageFields.Split(','))
				{
					string trimmed = field.Trim();
					if (trimmed != string.Empty)
					{
						preloadFields.Add(trimmed);
					}
				}
			}

			// nodes sharing the same signature share the same client side constructor
			HybridDictionary constructors = new HybridDictionary();
			foreach (NodeDesc desc in NodesDesc)
			{
				// The first node with a given signature renders the full function under a newly
				// allocated name; later ones only record that name, since a null writer stops
				// RenderConstructor.
				object constructorName = constructors[desc.ConstructorIndex];
				if (constructorName == null)
				{
					desc.RenderConstructor(scripting.AllocateClientSideName(), writer, preloadFields);
					constructors[desc.ConstructorIndex] = desc.ConstructorName;
				}
				else
				{
					desc.RenderConstructor((string)constructorName, null, preloadFields);
				}
			}

			// The variable holds the root's nested constructor calls, which cover every descriptor
			// still in the tree.
			string childsInstance = scripting.AllocateClientSideName();
			writer.Write("var " + childsInstance + "=");
			((NodeDesc)NodesDesc[NodesDesc.Count - 1]).RenderStructure(writer);
			writer.Write(";\n");

			SmartLinkCore.ClientSideObject.RenderCreateScript(writer, BuildCreateParams(childsInstance));

			writer.Write(InstanceExpression + ".nz();");
			writer.Write(SmartLinkUtils.EndScript);
			writer.Flush();

			return builder.ToString();
		}

		
		
		private NodeDesc BuildDescriptor(NodeDesc parentDesc, IHierarchicalLinkNode node, IList nodesDesc)
		{
			// The NodeDesc constructor already attaches the descriptor to parentDesc.Children; the
			// insert only orders the flat list.
			NodeDesc desc = CreateNodeDesc(parentDesc, node);
			
			nodesDesc.Insert(0, desc);

			return desc;
		}



		private void BuildDescriptors(NodeDesc parentDesc, int depth, IHierarchicalLinkNodes nodes, IList templatesDesc, IList templateSetsDesc, IList nodesDesc)
		{
			// the max depth thing is a precaution for requirement 5.9.4.5
			if (depth == MaxDepth)
			{
				return;
			}

			// Depth is tested before incrementing: with MaxDepth 2 the root's children and
			// grandchildren are built, great-grandchildren are not; with MaxDepth 0 nothing below
			// the root is built.
			depth++;

			NodeDesc desc;
			foreach (IHierarchicalLinkNode node in nodes)
			{
				if (node.Visible)
				{
					if (EnableSecurity)
					{
						try
						{
							HierarchicalLinkCore.Demand(node);
						}
						catch
						{
							// A node whose demand throws is skipped with its whole subtree, and
							// its parent is flagged per HideEmptyBranches to vanish if it ends up
							// childless.
							parentDesc.HideIfEmpty = HideEmptyBranches;

							continue;
						}
					}

					desc = BuildDescriptor(parentDesc, node, nodesDesc);

					// A disabled node keeps its descriptor, but its children are never walked.
					if (!node.Disabled)
					{
						BuildDescriptors(desc, depth, node.Nodes, templatesDesc, templateSetsDesc, nodesDesc);
					}
				}
			}

				// A childless child flagged HideIfEmpty is removed from the tree and flags this
				// parent, so the pruning in the grandparent's call can remove this parent in turn.
				// Example: A's only child is denied, so A ends childless and flagged; the root's
				// loop removes A and flags the root. The flat list still holds the removed
				// descriptor.
				for (int i = 0; i < parentDesc.Children.Count;i++)
				{
					NodeDesc child = (NodeDesc)parentDesc.Children[i];

					if (child.Children.Count == 0 && child.HideIfEmpty)
					{
						// if the child has no children ... remove it ...
						child.Parent.HideIfEmpty = true;
						child.Parent.Children.Remove(child);
						// Steps back so the child shifted into slot i is not skipped.
						i--;
					}
				}

				CompleteChildDescriptors(parentDesc);
		}


		[Category("Behavior")]
		[DefaultValue(false)]
		public bool EnableNOSCRIPT
		{
			get
			{
				return (bool)GetCoreValue("EnableNOSCRIPT");
			}
			set
			{
				SetCoreValue("EnableNOSCRIPT", value);
			}
		}



		protected abstract NodeDesc CreateRootNodeDesc(IHierarchicalLinkNode root);
		protected abstract NodeDesc CreateNodeDesc(NodeDesc parent, IHierarchicalLinkNode node);



		protected abstract void BuildRootNodeDesc(NodeDesc desc);



		/// <summary>
		/// dataBindings keys map, in enumeration order, to constructor argument positions;
		/// ConstructorIndex, RenderConstructor and RenderStructure all enumerate the same
		/// dictionary, so their positions agree.
		/// </summary>
		protected abstract class NodeDesc
		{
			private string csClassName;
			private IHierarchicalLinkNode node;
			private NodeDesc parent;
			/// <summary>
			/// Set when a child was denied by security; read by the parent's pruning loop in
			/// BuildDescriptors.
			/// </summary>
			public bool HideIfEmpty = false;
			private ArrayList children = new ArrayList();
			private string constructorIndex = null;
			private string constructorName = null;
			private HybridDictionary dataBindings = new HybridDictionary();
			/// <summary>
			/// Extra fields this node must bind, mainly those its children could not evaluate and
			/// pushed up.
			/// </summary>
			private StringCollection clientSideData = new StringCollection();

			protected abstract string CsNodesParser { get; }
			protected abstract void OnDataBind(IDictionary dataBindings); 
			protected abstract void OnBindTemplates(IList templates);


			public string CsClassName { get { return csClassName; } }


			private TemplateSetDesc templateSet = null;

			public NodeDesc(string csClassName, NodeDesc parent, IHierarchicalLinkNode node)
			{
				this.csClassName = csClassName;

				this.parent = parent;
				
				if (parent != null)
				{
					// Creating a descriptor is enough to place it in the tree.
					parent.Children.Add(this);
				}

				this.node = node;
			}


			public void RenderStructure(HtmlTextWriter writer)
			{
					// The argument order must match RenderConstructor: bindings in dictionary
					// order, then the template-set slot, then the optional postback flag, then the
					// child calls.
					writer.Write(ConstructorName + "(");


				bool isFirst = true;
				foreach (DictionaryEntry entry in dataBindings)
				{
					if (isFirst)
					{
						isFirst = false;
					}
					else
					{
						writer.Write(",");
					}
					
					if (entry.Value == null)
					{
						writer.Write("null");
					}
					else if (entry.Value is int)
					{
						writer.Write(entry.Value.ToString());
					}
					else
					{
						// Values other than null and int become escaped string literals.
						writer.Write("\"" + SmartLinkUtils.ScriptString(entry.Value.ToString()) + "\"");
					}
				}
				
				// The slot appears only for a non-default set, matching ";templateSetID" in
				// ConstructorIndex and the n.ts assignment in the constructor.
				if (TemplateSet != null && TemplateSet.Usage != -1)
				{
					if (isFirst)
					{
						isFirst = false;
					}
					else
					{
						writer.Write(",");
					}
					writer.Write(TemplateSet.InstanceSlot.ToString());
				}

				// Written only when it differs from the control's own EnablePostBack. The
				// constructor recognises it by its value 0 or 1, unlike the child calls that
				// follow. Example: control posts back but the node is disabled, so "0" is written.
				bool epb = Node.EnablePostBack && !Node.Disabled && !Node.NonSelectable;
				if (epb != ((ISmartLink)node.Control).EnablePostBack)
				{ 
					if (isFirst)
					{
						isFirst = false;
					}
					else
					{
						writer.Write(",");
					}
					writer.Write(epb ? "1" : "0");
				}

				int count = Children.Count;
				if (count > 0)
				{
					if (!isFirst)
					{
						writer.Write(",");
					}
					else
					{
						isFirst = false;
					}
				
					// Children are comma-joined with no trailing comma. Example: bindings
					// Text="Home", @Id=3, non-default slot 2 and two children give
					// f1("Home",3,2,f2(...),f2(...)).
					count--;

					for (int i=0;i<count;i++)
					{
						((NodeDesc)Children[i]).RenderStructure(writer);

						writer.Write(",");
					}

					((NodeDesc)Children[count]).RenderStructure(writer);
				}

				writer.Write(")");
			}



			public IList Children { get { return children; } }

			public string ConstructorIndex
			{
				get
				{					
					// Cached on first read, so it must be read only after DataBind. Example: keys
					// Text and @Icon with a non-default set give "Text;@Icon;;templateSetID".
					// Equal strings mean the keys enumerate in the same order, so shared
					// constructors line up positionally.
					if (constructorIndex == null)
					{
							if (dataBindings.Keys.Count > 0)
							{
								foreach (string key in dataBindings.Keys)
								{
									constructorIndex += key + ";";
								}
							}
							else
							{
								constructorIndex = string.Empty;
							}

						if (TemplateSet != null && TemplateSet.Usage != -1)
						{
							constructorIndex += ";templateSetID";
						}

					}
					
					return constructorIndex;
				}
			}



			public string ConstructorName { get { return constructorName; } }
			public void RenderConstructor(string constructorName, HtmlTextWriter writer, IList preloadFields)
			{
				this.constructorName = constructorName;

				if (writer == null)
				{
					return;
				}

				writer.Write("function " + constructorName + "(");
				
				writer.Write("){");

				writer.Write("var n=(new " + CsClassName + "()).ini();");

				writer.Write("var a=arguments;");


				int index = 0;
				foreach (string key in dataBindings.Keys)
				{
					// Keys starting with '@' are stored in n.Data without the '@'; other keys
					// become direct members of n.
					if (key[0] == '@')
					{
						string field = key.Substring(1);
						if (preloadFields.Contains(field))
						{
							writer.Write("slpi(n.Data[\"" + field + "\"]=a[" + index + "]);");
						}
						else
						{
							writer.Write("n.Data[\"" + field + "\"]=a[" + index + "];");
						}

					}
					else
					{
						writer.Write("n." + key + "=a[" + index + "];");
					}
					
					index++;
				}

				if (TemplateSet != null && TemplateSet.Usage != -1)
				{
					writer.Write("n.ts=a[" + (index++) + "];");
				}

				writer.Write("var i=" + index + ";");
					// Remaining arguments from i onward, the child calls, are handed to the
					// parser.
					writer.Write("if(a[i]==0 || a[i]==1)n.epb=a[i++];");

				writer.Write("return " + CsNodesParser + "(n,a,i);");

				writer.Write("}");
			}



			public StringCollection ClientSideData { get { return clientSideData; } }

			public void DataBind()
			{
				object value = null;

				// The owning control's core supplies TransformRelativeValue, applied to each
				// evaluated value with the node's DataBoundUrlRoot.
				IHierarchicalLinkCore surrogate = (IHierarchicalLinkCore)((IControl)Node.Owner.Control).Core;

				// Subclass bindings go in first; the ClientSideDataItems loop may overwrite them,
				// while the template and ClientSideData loops skip keys already present.
				OnDataBind(dataBindings);

				foreach (string field in node.Owner.ClientSideDataItems)
				{
					string f = field;
					// The '@' is stripped only for evaluation; the binding keeps the original key
					// so RenderConstructor can route it into n.Data.
					if (field[0] == '@')
					{
						f = field.Substring(1);
					}

					// The third argument is true only for the root descriptor.
					if (Node.Eval(f, ref value, Parent == null))
					{
						dataBindings[field] = surrogate.TransformRelativeValue(f, value, Node.DataBoundUrlRoot);
					}
					else
					{
						// the property was not found for this node
						// try one level higher in the hierarchy 
						if (Parent != null && !Parent.ClientSideData.Contains(field))
						{
							Parent.ClientSideData.Add(field);
						}
					}
				}

				// Template fields are bound only for nodes that have a template set.
				if (templateSet != null)
				{
				    ArrayList templates = new ArrayList();
					OnBindTemplates(templates);

					foreach (TemplateDesc d in templates)
					{
						if (d != null)
						{
							foreach (string field in d.ClientSideData)
							{
								if (dataBindings.Contains(field))
								{
									continue;
								}
	
								if (field[0] == '@')
								{
									string f = field.Substring(1);
									if (node.Eval(f, ref value, Parent == null))
									{
										dataBindings[field] = surrogate.TransformRelativeValue(f, value, node.DataBoundUrlRoot);
									}
									else
									{
										// the property was not found for this node
										// try one level higher in the hierarchy 
										if (Parent != null && !Parent.ClientSideData.Contains(field))
										{
											Parent.ClientSideData.Add(field);
										}
									}
									
								}
								else
								{
									// we don't want to allow values with no data bindings, i.e. that would never change
									// thus rendering javascript code that she always at the same address ...
									// therefore we will just consider properties ...
									PropertyInfo property = Node.GetType().GetProperty(field);
									dataBindings[field] = property.GetValue(node, new object[0]);
								}
							}
						}
					}
				}

				// Because children bind first, this list already holds every field they pushed up;
				// a field this node also cannot evaluate is pushed one level higher again.
				foreach (string field in ClientSideData)
				{
					if (dataBindings.Contains(field))
					{
						continue;
					}
	
					if (field[0] == '@')
					{
						string f = field.Substring(1);
						if (Node.Eval(f, ref value, Parent == null))
						{
							dataBindings[field] = surrogate.TransformRelativeValue(f, value, Node.DataBoundUrlRoot);
						}
						else
						{
							// the property was not found for this node
							// try one level higher in the hierarchy 

							if (Parent != null && !Parent.ClientSideData.Contains(field))
							{
								Parent.ClientSideData.Add(field);
							}
						}
						
					}
					else
					{
						// we don't want to allow values with no data bindings, i.e. that would never change
						// thus rendering javascript code that she always at the same address ...
						// therefore we will just consider properties ...
						PropertyInfo property = Node.GetType().GetProperty(field);
						dataBindings[field] = property.GetValue(Node, new object[0]);
					}
				}
			}



			public IHierarchicalLinkNode Node { get { return node; } }
			public TemplateSetDesc TemplateSet { get { return templateSet; } set { templateSet = value; } }
			public NodeDesc Parent { get { return parent; } }
		}

		/// <summary>
		/// Data-binding Eval calls return placeholders instead of values and record each field
		/// name, so a template renders once as generic markup for client-side substitution.
		/// </summary>
		public class ScriptedNodeTemplateContainer : HierarchicalLink.NodeTemplateContainer, INodeTemplateContainer
		{
			private ArrayList parameters = new ArrayList();


			public ScriptedNodeTemplateContainer(IHierarchicalLinkNode node) : base(node)
			{
				
			}


			public string GetScriptedTemplate()
			{
				MemoryStream stream = new MemoryStream();
				HtmlTextWriter writer = new HtmlTextWriter(new StreamWriter(stream));
				Render(writer);
				writer.Flush();

				// The writer is flushed and the stream rewound first; otherwise the reader would
				// start at the end and read nothing.
				stream.Seek(0, SeekOrigin.Begin);

				string template = new StreamReader(stream).ReadToEnd();

				// Flattens the markup into one line and escapes it so it can sit inside a JavaScript
				// string literal. Example: "\r\n\t<b>\"x\"</b>\r\n" becomes "<b>\\\"x\\\"<\\/b>".
				return SmartLinkUtils.ScriptString(template.Replace("\r\n\t", " ").Replace("\r\n", "").Replace("\t", "").Trim());
			}



			public override object Eval(string name)
			{
				// Example: Eval("Text") records "@Text" once and returns "<%@Text%>".
				AddParameter("@" + name);

				return "<%@" + name + "%>";
			}


			protected void AddParameter(string name)
			{
				if (parameters.Contains(name))
				{
					return;
				}

				parameters.Add(name);
			}



			public IEnumerable Parameters { get { return parameters; } }
		}



		protected abstract class TemplateDesc : ClientSideObjectImpl
		{
			private ITemplate template;
			private IDHTMLHierarchicalLink link;

			private StringCollection clientSideData = new StringCollection();

			protected abstract ScriptedNodeTemplateContainer CreateContainer();


			public TemplateDesc(string className, IDHTMLHierarchicalLink link, ITemplate template) : base(className, link.SmartLinkContext)
			{
				this.link = link;
				this.template = template;
			}


			protected IDHTMLHierarchicalLink Link { get { return link; } }
			public IDHTMLHierarchicalLink HierarchicalLink { get { return link; } }
			public ITemplate Template { get { return template; } }
			public StringCollection ClientSideData { get { return clientSideData; } }
		
			public virtual void Render(HtmlTextWriter writer)
			{
				// DataBind on the container triggers the template's Eval calls; afterwards
				// Parameters lists the '@' fields, which become this template's ClientSideData for
				// NodeDesc.DataBind.
				ScriptedNodeTemplateContainer container = CreateContainer();
				Template.InstantiateIn(container);
				container.DataBind();

				foreach (string param in container.Parameters)
				{
					clientSideData.Add(param);
				}

				// The flattened, escaped markup is passed as the single quoted create argument.
				RenderCreateScript(writer, new string[] { "\"" + container.GetScriptedTemplate() + "\"" });
			}
		}
	}
}
