namespace GarsaVia.Web.UI.SmartLinks
{
	using System;

    /// <summary>
    /// Delegate that is called immediately after smart link control 
    /// has linked its content.    
    /// </summary>    
	public delegate void ContentLinkedHandler(object sender, ContentLinkedEventArgs e);    
}
