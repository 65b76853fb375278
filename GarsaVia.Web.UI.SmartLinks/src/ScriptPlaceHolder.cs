/*
 * A control that, during init, registers itself with the request's root context as the script
 * placeholder. The pending script blocks are then written at this control's position when it
 * renders, without any tag of its own, instead of going straight to the response.
 */
namespace GarsaVia.Web.UI.SmartLinks
{
	using System;
	using System.ComponentModel;
	using System.Web.UI;
	using System.Web.UI.WebControls;

	[ToolboxItem(false)]
	public class ScriptPlaceHolder : WebControl
	{
		#region Constructor

		public ScriptPlaceHolder()
		{
			rootContext = null;
			EnableViewState = false;
		}

		#endregion

		#region RootContext

		private IRootContext rootContext;
		protected override void OnInit(EventArgs e)
		{
			base.OnInit (e);
			rootContext = RootContext.GetContext(Context, Page);
			rootContext.RegisterScriptPlaceHolder(this);
		}

		#endregion
		
		#region Render

		protected override void Render(HtmlTextWriter writer)
		{
			rootContext.RenderScriptBlocks(writer);
		}

		#endregion
	}
}
