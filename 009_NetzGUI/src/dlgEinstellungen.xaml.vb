' Settings dialog whose seven Boolean properties each read and write a display flag on the shared
' Anwendung.Programm object, so toggling a bound checkbox changes that flag directly rather than a
' local copy. Each setter writes only when the value differs, then raises PropertyChanged with the
' property's name. On load, the window title and the checkbox and button captions are set through
' Anwendung.Translate. Accept saves the flags through Anwendung.WriteSettings and closes with a
' true result, while Cancel closes with a false result and leaves the flags as they are.
Imports System.ComponentModel
Imports InstromKernel
Imports SyviNor

Public Class dlgEinstellungen
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Both the getter and the setter go to Anwendung.Programm, so a change made elsewhere shows
    ''' here on the next read. The equality check means that setting True onto True raises no
    ''' notification. The same pattern repeats for every property below.
    ''' </summary>
    Public Property BMKBezeichnung As Boolean
        Get
            Return Anwendung.Programm.BMKBezeichnung
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.BMKBezeichnung <> value Then
                Anwendung.Programm.BMKBezeichnung = value
                NotifyPropertyChanged("BMKBezeichnung")
            End If
        End Set
    End Property

    Public Property Abgangsnummern As Boolean
        Get
            Return Anwendung.Programm.Abgangsnummern
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.Abgangsnummern <> value Then
                Anwendung.Programm.Abgangsnummern = value
                NotifyPropertyChanged("Abgangsnummern")
            End If
        End Set
    End Property


    Public Property KnotenBezeichnung As Boolean
        Get
            Return Anwendung.Programm.KnotenBezeichnung
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.KnotenBezeichnung <> value Then
                Anwendung.Programm.KnotenBezeichnung = value
                NotifyPropertyChanged("KnotenBezeichnung")
            End If
        End Set
    End Property


    Public Property ZweigBezeichnung As Boolean
        Get
            Return Anwendung.Programm.ZweigBezeichnung
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.ZweigBezeichnung <> value Then
                Anwendung.Programm.ZweigBezeichnung = value
                NotifyPropertyChanged("ZweigBezeichnung")
            End If
        End Set
    End Property

    Public Property VerbraucherBezeichnung As Boolean
        Get
            Return Anwendung.Programm.VerbraucherBezeichnung
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.VerbraucherBezeichnung <> value Then
                Anwendung.Programm.VerbraucherBezeichnung = value
                NotifyPropertyChanged("VerbraucherBezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' In the Loaded handler, this flag's checkbox caption is translated from the key "Daten", not
    ''' from the property's own name.
    ''' </summary>
    Public Property ObjektTyp As Boolean
        Get
            Return Anwendung.Programm.ObjektTyp
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.ObjektTyp <> value Then
                Anwendung.Programm.ObjektTyp = value
                NotifyPropertyChanged("ObjektTyp")
            End If
        End Set
    End Property


    Public Property VerbraucherLeistung As Boolean
        Get
            Return Anwendung.Programm.VerbraucherLeistung
        End Get
        Set(value As Boolean)
            If Anwendung.Programm.VerbraucherLeistung <> value Then
                Anwendung.Programm.VerbraucherLeistung = value
                NotifyPropertyChanged("VerbraucherLeistung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' An exception from any Translate call is passed to AppError.Message, and the captions after
    ''' the failing one keep their existing content. Because the exception is caught, the dialog
    ''' still opens.
    ''' </summary>
    Private Sub dlgEinstellungen_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            Title = Anwendung.Translate("Einstellungen")
            cbBetriebsmittelkennzeichen.Content = Anwendung.Translate("Betriebsmittelkennzeichen")
            cbKnotenbezeichnung.Content = Anwendung.Translate("Knotenbezeichnung")
            cbVerbraucherleistung.Content = Anwendung.Translate("Verbraucherleistung")
            cbZweigbezeichnung.Content = Anwendung.Translate("Zweigbezeichnung")

            cbObjektTyp.Content = Anwendung.Translate("Daten")
            cbVerbraucherBezeichnung.Content = Anwendung.Translate("Verbraucherbezeichnung")

            ButtonAccept.Content = Anwendung.Translate("Übernehmen")
            ButtonCancel.Content = Anwendung.Translate("Abbrechen")
        Catch ex As Exception
            AppError.Message(ex, False)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonCancel.Click
        DialogResult = False
        Close()
    End Sub

    ''' <summary>
    ''' WPF accepts a DialogResult only on a window opened with ShowDialog. The wait cursor covers
    ''' the time WriteSettings takes to save the flags, which are already in Anwendung.Programm.
    ''' </summary>
    Private Sub ButtonAccept_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonAccept.Click
        Cursor = Windows.Input.Cursors.Wait
        DialogResult = True
        Anwendung.WriteSettings()
        Close()
    End Sub

    ''' <summary>
    ''' The string passed here must match the property name exactly, or bindings to that property
    ''' will not refresh.
    ''' </summary>
    Private Sub NotifyPropertyChanged(prop As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(prop))
    End Sub

    ''' <summary>
    ''' This event is raised only from NotifyPropertyChanged, with this dialog as the sender.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
