' Collects the installation size of a device, either as a single per-device installation dimension
' (PLE) or as width and height, depending on the Typ mode. Typ picks which inputs the user may
' see. In the Beides mode, the checkbox state further chooses between the PLE grid and the size
' grid. The Typ setter, the IsReiheneinbaumodul setter and the checkbox click all funnel into
' UpdateControls, which recomputes every visibility from the current state. The value properties
' read and write the numeric up-down controls directly, and the label texts are translated once
' the control has loaded.
Imports InstromKernel
Imports System.Windows.Controls

Partial Public Class GroesseConfigCtrl
	Inherits UserControl

       Public Enum CtrlType
           NurPLE
           NurGroesse
           Beides
       End Enum

       ''' <summary>
       ''' Setting the mode immediately re-runs UpdateControls, so callers can switch modes at any
       ''' time after construction.
       ''' </summary>
       Public Property Typ() As CtrlType
           Get
               Return _typ
           End Get
           Set(ByVal value As CtrlType)
               _typ = value
               UpdateControls()
           End Set
       End Property
       

       ''' <summary>
       ''' Writing this flag updates the checkbox and re-evaluates visibility. It only changes what
       ''' is shown while Typ is Beides, because the other modes ignore the checkbox.
       ''' </summary>
       Public Property IsReiheneinbaumodul() As Boolean
           Get
               Return Me.cbIsReiheneinbaumodul.IsChecked
           End Get
           Set(ByVal value As Boolean)
               Me.cbIsReiheneinbaumodul.IsChecked = value
               UpdateControls()
           End Set
       End Property

       Public Property PLE() As Double
           Get
               Return Me.PLENumUpDown.Value
           End Get
           Set(ByVal value As Double)
               Me.PLENumUpDown.Value = value
           End Set
       End Property
       Public Property VAPBreite() As Double
           Get
               Return Me.BreiteNumUpDown.Value
           End Get
           Set(ByVal value As Double)
               Me.BreiteNumUpDown.Value = value
           End Set
       End Property
       Public Property VAPHoehe() As Double
           Get
               Return Me.HoeheNumUpDown.Value
           End Get
           Set(ByVal value As Double)
               Me.HoeheNumUpDown.Value = value
           End Set
       End Property

       ''' <summary>
       ''' The default is Beides, but UpdateControls only runs from the setters and the click
       ''' handler. Until one of them runs, the visibility stays as the markup defines it.
       ''' </summary>
       Private _typ As CtrlType = CtrlType.Beides

       Public Sub New()

           ' Dieser Aufruf ist für den Designer erforderlich.
           InitializeComponent()

       End Sub

       Private Sub UpdateControls()
           ' Both labels and the checkbox are collapsed first, so each branch only has to switch
           ' on the parts it needs. For example, Beides with the box checked ends with the
           ' checkbox and the PLE grid visible, and both labels and the size grid hidden.
           Me.LabelNurPLE.Visibility = Windows.Visibility.Collapsed
           Me.LabelNurGroesse.Visibility = Windows.Visibility.Collapsed
           Me.cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Collapsed
           If Me.Typ = CtrlType.NurGroesse Then
               Me.GridGroesse.Visibility = Windows.Visibility.Visible
               Me.LabelNurGroesse.Visibility = Windows.Visibility.Visible
               Me.GridPLE.Visibility = Windows.Visibility.Collapsed
           ElseIf Me.Typ = CtrlType.NurPLE Then
               Me.GridGroesse.Visibility = Windows.Visibility.Collapsed
               Me.LabelNurPLE.Visibility = Windows.Visibility.Visible
               Me.GridPLE.Visibility = Windows.Visibility.Visible
           Else
               Me.cbIsReiheneinbaumodul.Visibility = Windows.Visibility.Visible
               ' An unset (Nothing) check state counts as false here, so the size grid is shown.
               If Me.cbIsReiheneinbaumodul.IsChecked Then
                   Me.GridGroesse.Visibility = Windows.Visibility.Collapsed
                   Me.GridPLE.Visibility = Windows.Visibility.Visible
               Else
                   Me.GridGroesse.Visibility = Windows.Visibility.Visible
                   Me.GridPLE.Visibility = Windows.Visibility.Collapsed
               End If
           End If
       End Sub

       Private Sub VerteilerConfigCtrl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
           Me.LabelNurGroesse.Content = Anwendung.Translate("Einbaumaße") & ":"
           Me.LabelHoehe.Content = Anwendung.Translate("Höhe") & ":"
           Me.LabelBreite.Content = Anwendung.Translate("Breite") & ":"
           Me.LabelNurPLE.Content = Anwendung.Translate("Reiheneinbaumodul")
           Me.LabelPLEPraefix.Content = Anwendung.Translate("Einbaumaß je Gerät") & ":"
           Me.cbIsReiheneinbaumodul.Content = Anwendung.Translate("Reiheneinbaumodul")
       End Sub

       ''' <summary>
       ''' Re-evaluates visibility after the user toggles the box, so the PLE and size grids swap in
       ''' the Beides mode.
       ''' </summary>
       Private Sub cbIsReiheneinbaumodul_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
           UpdateControls()
       End Sub
   End Class
