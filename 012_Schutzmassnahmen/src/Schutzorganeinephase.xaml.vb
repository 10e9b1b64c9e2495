Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Ein Schutzorgan, dass nur auf einer Phase anliegt
''' </summary>
Public Class SchutzorganEinephase
    Inherits UserControl

    ''' <summary>
    ''' Der Schutzorgantyp
    ''' </summary>
    Dim Typ As clsSchutzorgan.enumSchutzorganTyp


    Public Shared Shadows SchutzorgantypProperty As DependencyProperty = DependencyProperty.Register("Schutzorgantyp", GetType(clsSchutzorgan.enumSchutzorganTyp), GetType(SchutzorganEinephase),
                                                                                  New PropertyMetadata(clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter))


    ''' <summary>
    ''' Der Schutzorgantyp, der angezeigt wird
    ''' </summary>
    Public Property Schutzorgantyp As clsSchutzorgan.enumSchutzorganTyp
        Get
            Return GetValue(SchutzorgantypProperty)
        End Get
        Set(ByVal value As clsSchutzorgan.enumSchutzorganTyp)
            ' A value set through a binding or SetValue skips InitDisplay.
            SetValue(SchutzorgantypProperty, value)
            InitDisplay()
        End Set
    End Property

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        InitDisplay()
    End Sub

    ''' <summary>
    ''' Anzeigen des richtigen Bildes
    ''' </summary>
    Public Sub InitDisplay()
        Try
            Select Case Schutzorgantyp
                Case clsSchutzorgan.enumSchutzorganTyp.Leitungsschutzschalter

                    ' Exactly one canvas is visible per known type. Opacity 0 still lets the
                    ' hidden canvases take mouse hits.
                    Leitungsschutzschalter.Opacity = 1
                    Leitungsschalter.Opacity = 0
                    NHSicherung.Opacity = 0
                Case clsSchutzorgan.enumSchutzorganTyp.Leistungsschalter
                    Leitungsschutzschalter.Opacity = 0
                    Leitungsschalter.Opacity = 1
                    NHSicherung.Opacity = 0
                Case clsSchutzorgan.enumSchutzorganTyp.NHSicherung
                    Leitungsschutzschalter.Opacity = 0
                    Leitungsschalter.Opacity = 0
                    NHSicherung.Opacity = 1
            End Select
        Catch ex As Exception

        End Try
    End Sub
End Class
