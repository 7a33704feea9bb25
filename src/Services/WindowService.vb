' Empty service class with only a public parameterless constructor.
Namespace Services
Public Class WindowService

    Public Sub New()
    End Sub
End Class
End Namespace
