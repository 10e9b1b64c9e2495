''' <summary>
''' DrawingVisual that keeps the IVAP_Objekt it was created with, exposed as VAPObjekt.
''' </summary>
Public Class VAPVisual
    Inherits Windows.Media.DrawingVisual

    Private _o As IVAP_Objekt
    Public ReadOnly Property VAPObjekt As IVAP_Objekt
        Get
            Return _o
        End Get
    End Property

    Public Sub New(ByVal o As IVAP_Objekt)
        _o = o
    End Sub

End Class
