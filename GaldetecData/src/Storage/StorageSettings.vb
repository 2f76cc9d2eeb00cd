' Holds one account's file-storage configuration: the platform name and its auth, refresh and
' account tokens, defaults for customer uploads and visibility, and, for Dropbox and Drive, a
' presence flag plus the customer root folder.
Namespace Storage
	Public Class StorageSettings
		Public Property platform As String
		Public Property authToken As String
		Public Property refreshToken As String
        ''' <summary>
        ''' Starts at 0 until a value is assigned or deserialized.
        ''' </summary>
        Public Property tokenExpiration As Integer = 0
        Public Property accountToken As String
        Public Property allowCustomerUploads As Boolean
        Public Property defaultVisibleToCustomer As Boolean
        Public Property defaultShowOnDashboard As Boolean
		Public Property hasDropbox As Boolean
		Public Property dropbox_customer_root As String = ""
		Public Property hasDrive As Boolean
        Public Property drive_customer_root As String = ""
		Public Property drive_customer_root_id As String = ""
	End Class
End Namespace
