// The signed-out page: BaseClasses' sign-out of the signed-in user, with a link to the sign-in page.
public partial class Security_SignOut : BaseClasses.Web.UI.BasePage
{
    protected override void OnLoad(System.EventArgs e)
    {
        base.OnLoad(e);
        this.CurrentSecurity.Logout(this);
        this.SignInLink.NavigateUrl = BaseClasses.Configuration.ApplicationSettings.Current.SignInPageUrl;
    }
}
