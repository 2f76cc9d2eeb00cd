' Actions a timeline entry records, numbered from 100 mostly in tens, with in-between values such
' as ResetRequest (132) for variants; End needs brackets because it is a keyword.
Namespace App.Timeline
	Public Enum TimelineEntryVerb
		Add = 100
		Update = 110
		Remove = 120
		Reset = 130
		ResetRequest = 132
		Request = 140
		Approve = 150
		Enable = 160
		Disable = 170
		Suspend = 175
		Unsuspend = 176
		Start = 180
		[End] = 190
		Pause = 192
		Cancel = 200
		Replace = 210
		Send = 220
		Purge = 230
		[Navigate] = 240
		Apply = 250
		Consume = 255
		Open = 260
		[Close] = 270
		Login = 280
		TwoFactorAuth = 285
		LogOut = 290
		Reindex = 300
		Import = 310
		Export = 320
		Terminate = 330
		ViewHistory = 340
		Print = 350
	End Enum
End Namespace
