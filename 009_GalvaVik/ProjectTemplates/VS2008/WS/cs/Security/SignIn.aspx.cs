// The sign-in page: BaseClasses' sign-in with a user name and password of the users table; a user signed in goes on
// to the page that sent for the sign-in (ReturnUrl), or to the start page.
public partial class Security_SignIn : BaseClasses.Web.UI.BasePage
{
    protected override void OnInit(System.EventArgs e)
    {
        base.OnInit(e);
        this.SignInButton.Click += this.SignInButton_Click;
    }

    private void SignInButton_Click(object sender, System.EventArgs e)
    {
        string message = null;
        if (!this.CurrentSecurity.SetLoginInfo(this.UserName.Text, this.Password.Text, ref message))
        {
            this.Message.Text = "The user name or password is not valid.";
            return;
        }
        string returnUrl = this.Request.QueryString["ReturnUrl"];
        this.Response.Redirect(string.IsNullOrEmpty(returnUrl) ? BaseClasses.Configuration.ApplicationSettings.Current.DefaultPageUrl : returnUrl);
    }
}
