/*
 * Declares two class attributes that each carry a Type; TemplateTypeAttribute may repeat and is
 * inherited, and SmartLinkBase checks loaded templates against every one.
 */
using System;

namespace GarsaVia.Web.UI.SmartLinks
{
	[AttributeUsage( AttributeTargets.Class)]
	public class TypeAttribute : Attribute
	{
		public Type Type;
		public TypeAttribute(Type type)
		{
			this.Type = type;
		}
	}

	[AttributeUsage(AttributeTargets.Class, Inherited=true, AllowMultiple=true)]
	public class TemplateTypeAttribute : Attribute
	{
		private Type type;

		public TemplateTypeAttribute(Type type)
		{
			this.type = type;
		}
		public TemplateTypeAttribute(string type)
		{
			// With throwOnError set to true, a name that cannot be resolved throws here instead of
			// storing a null Type.
			this.type = Type.GetType(type, true);
		}
		public Type Type
		{
			get
			{
				return type;
			}
		}
	}
}
