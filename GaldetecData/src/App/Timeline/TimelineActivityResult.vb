' Outcome of a timeline activity, with success as zero.
Namespace App.Timeline
	Public Enum TimelineActivityResult
		success = 0
		fail = 1
	End Enum
End Namespace
