' Base class for the WPF diagram controls. Its shared members read the current input data from
' clsMain.Eingabedaten and use it to decide how many diagrams apply (AnzahlSchaltbilder) and which
' concrete ESB_ subclass a given index stands for (CreateESB). When an instance is loaded, it
' walks its own visual tree and fills every named KFI.BildText with the symbol parts and display
' string that clsMain.ESB.Liste holds under that name. Callers are expected to pass CreateESB
' indices from 0 to AnzahlSchaltbilder - 1.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports WPFControls


Public Class ESB_Base
    Inherits UserControl

    ''' <summary>
    ''' Shared by all diagram instances. When False, UpdateBildText still sets K1 and K2 but blanks
    ''' Wert. A change only shows after the next UpdateTextAnzeige call, for example on Loaded.
    ''' </summary>
    Public Shared Property WerteAnzeigen As Boolean = True

    ''' <summary>
    ''' Body-current zones as numbered by KFI.clsWirkungsbereich.GetBereich (0 below the animation
    ''' threshold, then zones 1 to 4).
    ''' </summary>
    Public Enum enmKoerperstrombereich
        Koerperstrombereich_01
        Koerperstrombereich_1
        Koerperstrombereich_2
        Koerperstrombereich_3
        Koerperstrombereich_4
    End Enum
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' With no fault present the result is 1, and any network type other than TN, TT or IT also
    ''' falls through to 1. For TN and TT, a single fault gives 8 or 7 diagrams and both faults give
    ''' 2. IT is the reverse: a single fault gives 2, while both faults give 7, or 6 when
    ''' ZPA_vorhanden is False.
    ''' </summary>
    Public Shared ReadOnly Property AnzahlSchaltbilder As Integer
        Get
            If FehlerA OrElse FehlerB Then
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.TN
                        If FehlerA AndAlso FehlerB Then
                            Return 2
                        Else
                            Return 8
                        End If
                    Case clsNetzsystem.enumTyp.TT
                        If FehlerA AndAlso FehlerB Then
                            Return 2
                        Else
                            Return 7
                        End If
                    Case clsNetzsystem.enumTyp.IT
                        If FehlerA AndAlso FehlerB Then
                            If ZPA_vorhanden Then
                                Return 7
                            Else
                                Return 6
                            End If
                        Else
                            Return 2
                        End If
                End Select
            End If
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Maps a diagram index to a new control. The result depends on the index, on NetzsystemTyp
    ''' and, for indices 2 and 3 in TN/TT, on whether FehlerA is set (a variant if so, otherwise b).
    ''' </summary>
    Public Shared Function CreateESB(Index As Integer) As ESB_Base
        ' In IT without ZPA the count is one lower, so indices from 2 upward move by one and
        ' ESB_3_IT is skipped. Example: for IT with both faults and no ZPA, AnzahlSchaltbilder is
        ' 6, index 2 yields ESB_4_IT and index 5 yields ESB_7_IT.
        If NetzsystemTyp = clsNetzsystem.enumTyp.IT And Index >= 2 And Not ZPA_vorhanden Then
            Index += 1
        End If


        Select Case Index
            Case 0
                Return New ESB_1
            Case 1
                Return New ESB_2
            Case 2
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.IT
                        Return New ESB_3_IT
                    Case clsNetzsystem.enumTyp.TN, clsNetzsystem.enumTyp.TT
                        If FehlerA Then
                            Return New ESB_3a
                        Else
                            Return New ESB_3b
                        End If
                End Select
            Case 3
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.IT
                        Return New ESB_4_IT
                    Case clsNetzsystem.enumTyp.TN, clsNetzsystem.enumTyp.TT
                        If FehlerA Then
                            Return New ESB_4a
                        Else
                            Return New ESB_4b
                        End If
                End Select
            Case 4
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.TN
                        Return New ESB_5_TN
                    Case clsNetzsystem.enumTyp.TT
                        Return New ESB_5_TT
                    Case clsNetzsystem.enumTyp.IT
                        Return New ESB_5_IT
                End Select
            Case 5
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.TN
                        Return New ESB_6_TN
                    Case clsNetzsystem.enumTyp.TT
                        Return New ESB_6_TT
                    Case clsNetzsystem.enumTyp.IT
                        Return New ESB_6_IT
                End Select
            Case 6
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.TN
                        Return New ESB_7_TN
                    Case clsNetzsystem.enumTyp.TT
                        Return New ESB_7_TT
                    Case clsNetzsystem.enumTyp.IT
                        Return New ESB_7_IT
                End Select
            Case 7
                Select Case NetzsystemTyp
                    Case clsNetzsystem.enumTyp.TN
                        Return New ESB_8_TN
                End Select
        End Select
        ' Reached for indices outside 0 to 7, for index 7 outside TN, and for network types not
        ' handled by the inner Select, so callers must allow for Nothing.
        Return Nothing
    End Function


    ''' <summary>
    ''' These shared properties read clsMain.Eingabedaten on every access, so clsMain.Eingabedaten
    ''' must already be loaded, and the results always reflect the current input.
    ''' </summary>
    Public Shared ReadOnly Property NetzsystemTyp As clsNetzsystem.enumTyp
        Get
            Return clsMain.Eingabedaten.Netzsystem.Typ
        End Get
    End Property
    Public Shared ReadOnly Property VerbrauchertypA As KFI.clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return clsMain.Eingabedaten.VerbraucherA.Typ
        End Get
    End Property
    Public Shared ReadOnly Property VerbrauchertypB As KFI.clsVerbraucherBase.enumVerbraucherTyp
        Get
            Return clsMain.Eingabedaten.VerbraucherB.Typ
        End Get
    End Property
    Public Shared ReadOnly Property FehlerA As Boolean
        Get
            Return clsMain.Eingabedaten.R_Fa.Vorhanden
        End Get
    End Property

    Public Shared ReadOnly Property FehlerB As Boolean
        Get
            Return clsMain.Eingabedaten.R_Fb.Vorhanden
        End Get
    End Property
    ''' <summary>
    ''' True while the PE breaker of R_ZPA is closed. Only IT diagrams depend on it, through
    ''' AnzahlSchaltbilder and the index shift in CreateESB.
    ''' </summary>
    Public Shared ReadOnly Property ZPA_vorhanden As Boolean
        Get
            Return Not clsMain.Eingabedaten.R_ZPA.Unterbrecher_PE.unterbrochen
        End Get
    End Property

    ''' <summary>
    ''' Empty hook that subclasses override; this class never calls it.
    ''' </summary>
    Friend Overridable Sub Display()

    End Sub

    ''' <summary>
    ''' Any exception while filling texts is swallowed, so a single faulty entry or tree never
    ''' disturbs the caller.
    ''' </summary>
    Friend Sub UpdateTextAnzeige()
        Try
            UpdateBildText(Me)
        Catch ex As Exception
            'Kein Fehler
        End Try
    End Sub


    Private Function UpdateBildText(ByVal Parent As FrameworkElement) As Boolean
        Dim _Child As FrameworkElement
        Dim _BildText As KFI.BildText

        Dim ESBItem As clsESB_Item = Nothing

        ' Depth-first walk: every non-BildText child is searched recursively, while BildText
        ' elements themselves are not descended into.
        For i = 0 To VisualTreeHelper.GetChildrenCount(Parent) - 1
            _Child = VisualTreeHelper.GetChild(Parent, i)
            If TypeOf (_Child) Is KFI.BildText Then
                _BildText = _Child
                Try
                    ' The element's x:Name is the key into clsMain.ESB.Liste, so only BildText
                    ' elements named like a registered entry get values. Unnamed or unknown ones
                    ' keep their content, and an exception here affects only this element.
                    If Not String.IsNullOrEmpty(_BildText.Name) AndAlso clsMain.ESB.Liste.TryGetValue(_BildText.Name, ESBItem) Then
                        With ESBItem
                            _BildText.K1 = .K1
                            _BildText.K2 = .K2

                            If WerteAnzeigen Then
                                _BildText.Wert = .AnzeigeString
                            Else
                                _BildText.Wert = ""
                            End If
                        End With
                    End If
                Catch ex As Exception
                    'do nothing
                End Try
            Else
                UpdateBildText(_Child)
            End If
        Next

    End Function


    ''' <summary>
    ''' Filling happens once per load; later value changes need another UpdateTextAnzeige call.
    ''' </summary>
    Private Sub Me_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        UpdateTextAnzeige()
    End Sub
End Class
