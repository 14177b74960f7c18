Imports BaseClasses.Data
Imports BaseClasses.Utils

''' <summary>
''' The record rules of the request transaction against the MariaDB tables: the record cache
''' and the validation a save runs; and the remember-me cookies of a page.
''' </summary>
Partial Public Class BaseClassesDatabaseTests

    ''' <summary>
    ''' A record read for writing twice in one request is the one cached object.
    ''' </summary>
    <Fact>
    Public Sub RecordCachedInTransaction()
        Dim table As Business.OrdersTable = Business.OrdersTable.Instance
        Assert.Same(table.GetRecordData(Key(2), True), table.GetRecordData(Key(2), True))
    End Sub

    ''' <summary>
    ''' An e-mail column takes only an address: a user whose e-mail is none is refused when saved
    ''' (the database itself would take it), and nothing is written.
    ''' </summary>
    <Fact>
    Public Sub InvalidEmailRefusedOnSave()
        CreateUsers()
        Dim users As Business.UsersTable = Business.UsersTable.Instance
        Dim user As Business.UsersRecord = CType(users.CreateRecord(Nothing), Business.UsersRecord)
        user.SetString("3", users.UserIdColumn)
        user.SetString("cid", users.UserNameColumn)
        user.SetString("cid.example.com", users.UserEmailColumn)
        Assert.NotNull(Record.Exception(Sub()
                                            user.Save()
                                            _Transaction.Commit()
                                        End Sub))
        Assert.Equal(2L, CLng(Scalar("SELECT COUNT(*) FROM Users")))
    End Sub

    ''' <summary>
    ''' The remember-me cookie a sign-in page writes is named for the application and http-only,
    ''' and the next request reads it back; a cookie not sent reads as empty.
    ''' </summary>
    <Fact>
    Public Sub RememberCookies()
        Try
            Dim response As System.Web.HttpResponse = StartRequest("http://localhost/SignIn.aspx").Response
            NetUtils.SetCookie(NetUtils.CookieUserName(), "ann")
            Assert.Equal({"GalvaVik_UserName"}, response.Cookies.AllKeys)
            Dim written As System.Web.HttpCookie = response.Cookies("GalvaVik_UserName")
            Assert.True(written.HttpOnly)

            StartRequest("http://localhost/SignIn.aspx").Request.Cookies.Add(written)
            Assert.Equal("ann", NetUtils.GetCookie(NetUtils.CookieUserName()))
            Assert.Equal("", NetUtils.GetCookie(NetUtils.CookiePassword()))
        Finally
            System.Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
