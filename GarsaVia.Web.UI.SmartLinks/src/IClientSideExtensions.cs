namespace GarsaVia.Web.UI.SmartLinks
{
	/// <summary>
	/// The cookie the client script keeps its state in.
	/// </summary>
	public interface IClientSideExtensions
	{
		string CookiePath
		{
			get;

			set;
		}

		string CookieName
		{
			get;

			set;
		}
	}
}
