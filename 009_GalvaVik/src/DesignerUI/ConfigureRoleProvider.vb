' Lets the user edit the role-manager cookie settings held in RoleManagerConfigStep.roleManager,
' all stored as strings, including the "true"/"false" flags. On construction MyInit loads every
' stored value into the controls and greys out the cookie fields when roles are not cached in a
' cookie. Changing the cacheRolesInCookie selection toggles those fields. On OK, the cookie fields
' are validated and written back only when caching is on. cacheRolesInCookie itself is always
' written, and then the form closes.
Namespace DesignerUI
Friend Class ConfigureRoleProvider
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These exact strings fill the boolean drop-downs and are compared with stored settings, so a
    ''' stored flag is only selected when its text matches one of them exactly, case included.
    ''' </summary>
    Friend Const trueValue As String = "true"
    Friend Const falseValue As String = "false"

    Private isChanged As Boolean = False

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyInit()
    End Sub

    Private Sub MyInit()
        ' Items are added before SelectedItem is set because a selection can only land on an item
        ' already in the list. DropDownList then stops the user from typing a value outside the
        ' list.
        cbxCreatePersistentCookie.Items.Add(trueValue)
        cbxCreatePersistentCookie.Items.Add(falseValue)
        cbxCreatePersistentCookie.SelectedItem = RoleManagerConfigStep.roleManager.createPersistentCookie
        cbxCreatePersistentCookie.DropDownStyle = ComboBoxStyle.DropDownList

        cbxCookieSlidingExpiration.Items.Add(trueValue)
        cbxCookieSlidingExpiration.Items.Add(falseValue)
        cbxCookieSlidingExpiration.SelectedItem = RoleManagerConfigStep.roleManager.cookieSlidingExpiration
        cbxCookieSlidingExpiration.DropDownStyle = ComboBoxStyle.DropDownList


        cbxCookieRequireSSL.Items.Add(trueValue)
        cbxCookieRequireSSL.Items.Add(falseValue)
        cbxCookieRequireSSL.SelectedItem = RoleManagerConfigStep.roleManager.cookieRequireSSL
        cbxCookieRequireSSL.DropDownStyle = ComboBoxStyle.DropDownList

        ' The four protection choices are kept as plain strings and written back verbatim on OK.
        cbxCookieProtection.Items.Add("All")
        cbxCookieProtection.Items.Add("Encryption")
        cbxCookieProtection.Items.Add("Validation")
        cbxCookieProtection.Items.Add("None")
        cbxCookieProtection.SelectedItem = RoleManagerConfigStep.roleManager.cookieProtection
        cbxCookieProtection.DropDownStyle = ComboBoxStyle.DropDownList

        cbxCacheRolesInCookie.Items.Add(trueValue)
        cbxCacheRolesInCookie.Items.Add(falseValue)
        cbxCacheRolesInCookie.SelectedItem = RoleManagerConfigStep.roleManager.cacheRolesInCookie
        cbxCacheRolesInCookie.DropDownStyle = ComboBoxStyle.DropDownList


        ' Text settings are copied in without checks, so invalid stored values only surface when
        ' OK validates them.
        tbxMaxCachedResults.Text = RoleManagerConfigStep.roleManager.maxCachedResults
        tbxDomain.Text = RoleManagerConfigStep.roleManager.domain
        tbxCookieTimeout.Text = RoleManagerConfigStep.roleManager.cookieTimeout
        tbxCookiePath.Text = RoleManagerConfigStep.roleManager.cookiePath
        tbxCookieName.Text = RoleManagerConfigStep.roleManager.cookieName

        ' This makes the initial enabled state match the loaded cacheRolesInCookie value before
        ' the user touches anything.
        If Me.cbxCacheRolesInCookie.SelectedItem.ToString() = falseValue Then
            DisableCookieOptions()
        End If
    End Sub

    ''' <summary>
    ''' Index 1 is falseValue because the items are added true then false, so reordering those adds
    ''' would invert this test and the one in btnOK_Click.
    ''' </summary>
    Private Sub cbxCacheRolesInCookie_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCacheRolesInCookie.SelectedIndexChanged
        ' Can't change any cookie info when cache roles in cookie if false.. 
        If cbxCacheRolesInCookie.SelectedIndex = 1 Then
            DisableCookieOptions()
        Else
            EnableCookieOptions()
        End If
    End Sub

    ''' <summary>
    ''' Only the nine dependent fields are disabled, never cbxCacheRolesInCookie itself, so the user
    ''' can always switch caching back on. This list must stay in step with EnableCookieOptions.
    ''' </summary>
    Private Sub DisableCookieOptions()
        cbxCreatePersistentCookie.Enabled = False
        cbxCookieSlidingExpiration.Enabled = False
        cbxCookieRequireSSL.Enabled = False
        cbxCookieProtection.Enabled = False
        tbxDomain.Enabled = False
        tbxMaxCachedResults.Enabled = False
        tbxCookieTimeout.Enabled = False
        tbxCookiePath.Enabled = False
        tbxCookieName.Enabled = False
    End Sub

    Private Sub EnableCookieOptions()
        cbxCreatePersistentCookie.Enabled = True
        cbxCookieSlidingExpiration.Enabled = True
        cbxCookieRequireSSL.Enabled = True
        cbxCookieProtection.Enabled = True
        tbxDomain.Enabled = True
        tbxMaxCachedResults.Enabled = True
        tbxCookieTimeout.Enabled = True
        tbxCookiePath.Enabled = True
        tbxCookieName.Enabled = True
    End Sub


    ''' <summary>
    ''' Index 0 is trueValue. Each failed check shows an error and exits before anything is written,
    ''' leaving the form open for correction.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Don't bother to validate anything not on screen.


        ' No need to validate the cookie portion unless cacheRolesInCookie was set to true
        If cbxCacheRolesInCookie.SelectedIndex = 0 Then

            ' cookie path cannot be empty 
            If tbxCookiePath.Text.Trim() = "" Then
                MessageBox.Show("Cookie Path cannot be empty.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' cookie name cannot be empty
            If tbxCookieName.Text.Trim() = "" Then
                MessageBox.Show("Cookie Name cannot be empty.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' cookie timeout must be positive number
            Dim timeout As Integer
            ' TryParse fails on empty text, non-digits, or numbers beyond Int32 range such as
            ' "3000000000". "0" parses but is rejected by the next branch, while "30" passes both.
            If Not Int32.TryParse(tbxCookieTimeout.Text, timeout) Then
                MessageBox.Show("The Cookie Timeout value must be a positive number.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            ElseIf timeout <= 0 Then
                MessageBox.Show("The Cookie Timeout value must be a positive number.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' maxCachedResults must be non-negative number
            If Not Int32.TryParse(tbxMaxCachedResults.Text, timeout) Then
                ' timeout is reused for the maxCachedResults value. Here "0" is accepted and "-1"
                ' is rejected.
                MessageBox.Show("Cookie MaxCachedResults value must be a non-negative number.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            ElseIf timeout < 0 Then
                MessageBox.Show("Cookie MaxCachedResults value must be a non-negative number.", "Configuration Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            ' The raw text is stored, not the trimmed or parsed value, so " 30 " passes TryParse
            ' and is saved with its spaces. Domain is never checked and may be saved empty.
            RoleManagerConfigStep.roleManager.cookieName = tbxCookieName.Text()
            RoleManagerConfigStep.roleManager.cookiePath = tbxCookiePath.Text()
            RoleManagerConfigStep.roleManager.cookieProtection = cbxCookieProtection.SelectedItem.ToString()
            RoleManagerConfigStep.roleManager.cookieRequireSSL = cbxCookieRequireSSL.SelectedItem.ToString()
            RoleManagerConfigStep.roleManager.cookieSlidingExpiration = cbxCookieSlidingExpiration.SelectedItem.ToString()
            RoleManagerConfigStep.roleManager.cookieTimeout = tbxCookieTimeout.Text()
            RoleManagerConfigStep.roleManager.createPersistentCookie = cbxCreatePersistentCookie.SelectedItem.ToString()
            RoleManagerConfigStep.roleManager.maxCachedResults = tbxMaxCachedResults.Text()
            RoleManagerConfigStep.roleManager.domain = tbxDomain.Text()
        End If
        ' This is written in both branches, so switching caching off saves "false" while leaving
        ' the earlier cookie settings in roleManager unchanged.
        RoleManagerConfigStep.roleManager.cacheRolesInCookie = Me.cbxCacheRolesInCookie.SelectedItem.ToString()
        Me.Close()
    End Sub


End Class
End Namespace
