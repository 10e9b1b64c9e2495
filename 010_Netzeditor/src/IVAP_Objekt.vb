' Defines what every plan-view element exposes: its identity, plan and parent IDs, position, size
' and status, the brush and pens that depend on that status, a rendered visual and an Edit call
' bound to an owner window, with changes reported through INotifyPropertyChanged.
Imports System.Windows

Public Interface IVAP_Objekt
    Inherits ComponentModel.INotifyPropertyChanged
    ReadOnly Property Name() As String
    ReadOnly Property ClassName() As String

    Property VerteilerplanID() As Int32
    Property VAPParentID() As Int32

    Property VAPBreite() As Double
    Property VAPHoehe() As Double
    Property VAPPosition() As Point
    Property VAPStatus() As VAPStatus

    ReadOnly Property VAPColor() As Media.Brush
    ReadOnly Property VAPPen() As Media.Pen
    ReadOnly Property VAPPenLight() As Media.Pen
    ReadOnly Property VAPPenStrong() As Media.Pen
    ReadOnly Property VAPVisual() As VAPVisual
    ReadOnly Property IsReiheneinbaumodul() As Boolean

    Function Edit(ByVal owner As Window) As Boolean
End Interface
