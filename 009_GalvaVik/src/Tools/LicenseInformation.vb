' Holds license-holder contact details, keys and the machine name as plain fields with no
' behaviour; every field except IsNamedUser, which is False, starts as Nothing.
Namespace Tools
Friend Class LicenseInformation

    Friend FirstName As String
    Friend LastName As String
    Friend Company As String
    Friend CountryCode As String
    Friend AreaCode As String
    Friend Phone As String
    Friend Email As String
    Friend SerialNumber As String
    Friend ClientKey As String
    Friend ClientKeyClear As String
    Friend ActivationKey As String
    Friend MachineName As String
    Friend SystemKey As String
    Friend NexusKey As String
    Friend IsNamedUser As Boolean = False

    Friend Title As String
    Friend Address1 As String
    Friend Address2 As String
    Friend City As String
    Friend State As String
    Friend Postcode As String
    Friend Country As String
End Class
End Namespace
