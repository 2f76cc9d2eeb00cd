' Stand-in for the Square SDK's Square.Models.Card that GaldetecData names: empty class, only the name used.
Namespace Square.Models
Public Class Card
End Class
End Namespace
