' Plain settings record for one toast popup: its type, title, message, colors, icon, progress bar,
' screen position and delay. It has no logic of its own.
Imports Newtonsoft.Json

Namespace App.Notifications
Public Class Toast


	Public Property stype As String
	Public Property title As String
	Public Property titleColor As String
	Public Property progressBar As Boolean
	Public Property progressBarColor As String
	Public Property message As String
	Public Property messageColor As String
	Public Property iconClass As String
	Public Property iconColor As String
	Public Property positionClass As String
	''' <summary>
	''' Unset members keep their type defaults: strings stay Nothing, progressBar is False and
	''' xdelay is zero.
	''' </summary>
	Public Property xdelay As Integer


End Class
End Namespace
