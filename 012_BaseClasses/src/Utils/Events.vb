' Names three before/after event pairs: logging in, logging out, and setting in.
Namespace Utils
	Public Enum Events
		LoggingIn
		LoggedIn
		LoggingOut
		LoggedOut
		SettingIn
		SetIn
	End Enum
End Namespace
