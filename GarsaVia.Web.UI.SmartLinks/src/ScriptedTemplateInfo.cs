/*
 * Holds a function name and a collection of argument strings, both fixed at construction. The
 * collection is stored and returned as the same instance, so callers can change it.
 */
using System.Collections.Specialized;

namespace GarsaVia.Web.UI.SmartLinks
{
	public class ScriptedTemplateInfo
	{
		public ScriptedTemplateInfo(string fcn, StringCollection args)
		{
			this.fcn = fcn;
			this.args = args;
		}

		private string fcn;
		public string Fcn
		{
			get
			{
				return fcn;
			}
		}

		private StringCollection args;
		public StringCollection Args
		{
			get
			{
				return args;
			}
		}
	}
}
