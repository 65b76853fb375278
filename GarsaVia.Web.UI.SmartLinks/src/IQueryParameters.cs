namespace GarsaVia.Web.UI.SmartLinks
{
	using System.Collections;

	/// <summary>
	/// Defines interface for SmartLink Url parameter collection.
	/// </summary>
	public interface IQueryParameters: IList
	{
		/// <summary>
		/// Returns string representation of the query string
		/// </summary>
		string Query { get; }

		/// <summary>
		/// Adds a single parameter to the collection.
		/// </summary>
		/// <param name="param"></param>
		void Add(QueryParam param);

		/// <summary>
		/// Adds a single parameter to the collection.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		void Add(string name, string value);

		/// <summary>
		/// Replaces exisitng parameter by given one.
		/// </summary>
		/// <param name="param"></param>
		void Replace(QueryParam param);

		/// <summary>
		/// Replaces exisitng parameter by given one.
		/// </summary>
		/// <param name="param"></param>
		void ReplaceAttributes(QueryParam param);

		/// <summary>
		/// Removes parameter by param name and value.
		/// </summary>
		/// <param name="param"></param>
		void Remove(QueryParam param);

		/// <summary>
		/// Removes parameter by name.
		/// </summary>
		/// <param name="name"></param>
		void Remove(string name);

		/// <summary>
		/// Removes parameter by name and value.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		void Remove(string name, string value);

		/// <summary>
		/// Gets a parameter by name. Returns null reference if there is no such
		/// parameter.
		/// </summary>
		QueryParam this[string name] { get; }

		/// <summary>
		/// Gets paramater by name and value.
		/// </summary>
		QueryParam this[string name, string value] { get; }

		/// <summary>
		/// Returns index of parameter with the specified name.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		int IndexOf(string name);

		/// <summary>
		/// Returns index of parameter with the specified name starting with specified index.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="from"></param>
		/// <returns></returns>
		int IndexOf(string name, int from);

		/// <summary>
		/// Returns index of parameter with the specified name and value.
		/// </summary>
		/// <param name="name"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		int IndexOf(string name, string value);

		/// <summary>
		/// Returns index of the specified parameter.
		/// </summary>
		/// <param name="param"></param>
		/// <returns></returns>
		int IndexOf(QueryParam param);
	}
}
