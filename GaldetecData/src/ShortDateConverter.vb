' Json.NET converter that stores DateTime values as yyyy-MM-dd text, so the time of day is lost on
' write and reads back as midnight.
Imports System.Globalization
Imports Newtonsoft.Json
Public Class ShortDateConverter
	Inherits JsonConverter



	Public Overrides Sub WriteJson(writer As JsonWriter, value As Object, serializer As JsonSerializer)
		Dim dt As DateTime = DirectCast(value, DateTime)
		writer.WriteValue(dt.ToString("yyyy-MM-dd"))
	End Sub

	Public Overrides Function ReadJson(reader As JsonReader, objectType As Type, existingValue As Object, serializer As JsonSerializer) As Object
		' ParseExact throws on text in any other shape and on a JSON null.
		Return DateTime.ParseExact(DirectCast(reader.Value, String), "yyyy-MM-dd", CultureInfo.InvariantCulture)
	End Function

	Public Overrides Function CanConvert(objectType As Type) As Boolean
		Return objectType Is GetType(DateTime)
	End Function

End Class
