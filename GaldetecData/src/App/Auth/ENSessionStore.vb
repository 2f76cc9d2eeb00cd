' Session storage backends; with no converter attribute, Json.NET writes these as numbers 0 and 1.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Namespace App.Auth
	Public Enum ENSessionStore
		mysql
		redis
	End Enum
End Namespace
