' Stand-in for the oSession.Session type that GaldetecData names: empty class, only the name used.
Namespace oSession
Public Class Session
End Class
End Namespace
