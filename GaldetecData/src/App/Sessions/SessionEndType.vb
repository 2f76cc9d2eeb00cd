' Ways a session can end, numbered explicitly from 1 to 3.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace App.Sessions
	Public Enum SessionEndType
		Logout = 1
		Timeout = 2
		Terminated = 3
	End Enum
End Namespace
