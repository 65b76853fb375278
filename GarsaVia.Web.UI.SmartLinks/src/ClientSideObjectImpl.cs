/*
 * Represents one client-side script object. It fetches the scripting support from the root context
 * on first use, reserves an instance slot once, and writes a script statement that constructs the
 * named class and stores the new object in that slot.
 */
using System.Web.UI;

namespace GarsaVia.Web.UI.SmartLinks
{
	public class ClientSideObjectImpl : IClientSideObject
	{
		private string className;
		private ISmartLinkContext context;
		/// <summary>
		/// -1 means no slot yet; InstanceSlot allocates on first read and caches the result, so
		/// every later read returns the same slot.
		/// </summary>
		private int instanceSlot = -1;

		private IClientSideScriptingSupport clientSideScriptingSupport = null;
		protected IClientSideScriptingSupport ClientSideScriptingSupport
		{
			get
			{
				if (clientSideScriptingSupport == null)
					clientSideScriptingSupport = (IClientSideScriptingSupport)RootContext.GetContext(context.HttpContext, null);
				return clientSideScriptingSupport;
			}
		}

		public ClientSideObjectImpl(string className, ISmartLinkContext context)
		{
			this.className = className;
			this.context = context;
		}

		public int InstanceSlot
		{
			get
			{
				if (instanceSlot == -1)
					instanceSlot = ClientSideScriptingSupport.AllocateInstanceSlot();
				return instanceSlot;
			}
		}

		public string InstanceExpression
		{
			get
			{
				return ClientSideScriptingSupport.GetInstanceExpression(InstanceSlot);
			}
		}

		public string ClassName
		{
			get
			{
				return className;
			}
		}

		public ISmartLinkContext SmartLinkContext
		{
			get
			{
				return context;
			}
		}

		public void RenderCreateScript(HtmlTextWriter writer, string[] arguments)
		{
			// Arguments are joined with commas and written verbatim, so they must already be
			// script expressions. For arguments {"a","b"} the output is expr=((new C()).ini(a,b));
			// and null or empty arguments give ini().
			writer.Write(InstanceExpression + "=((new " + className + "()).ini(");
			if (arguments != null)
			{
				if (arguments.Length > 0)
				{
					for (int i = 0; i < arguments.Length - 1; i++)
					{
						writer.Write(arguments[i] + ",");
					}
					writer.Write(arguments[arguments.Length - 1]);
				}
			}
			writer.Write("));");
		}

	}
}
