' Base consumer behaviour from KFI, with every update request routed to clsMain.UpdateSystem.
Imports KFI

Public Class clsVerbraucher
      Inherits clsVerbraucherBase
      Public Sub New(ID As String, Typ As enumVerbraucherTyp)
          MyBase.New(ID, Typ)
      End Sub

      Protected Overrides Sub UpdateSystem()
          clsMain.UpdateSystem()
      End Sub
  End Class
