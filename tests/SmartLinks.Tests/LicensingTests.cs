/*
 * Checks that the licensing provider returns no licence for the core of a menu link set up with
 * InitCore(null).
 */
using GarsaVia.Web.UI.SmartLinks;
using GarsaVia.Web.UI.SmartLinks.Licensing;
using Xunit;

namespace SmartLinks.Tests
{
	public class LicensingTests
	{
		[Fact]
		public void NoLicenceSettingGivesNoLicence()
		{
			MenuLink link = new MenuLink();
			link.InitCore(null);

			Assert.Null(new Provider().GetLicense(null, typeof(MenuLinkCore), ((IControl)link).Core, false));
		}
	}
}
