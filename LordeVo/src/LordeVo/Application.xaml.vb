' Declares the empty Application class within the LordeVo namespace.
Namespace LordeVo
Class Application

End Class
End Namespace
