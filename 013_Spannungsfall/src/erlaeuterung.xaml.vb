' Shows fixed German text explaining how cables are sized by voltage drop, and closes the window
' when OK is clicked. Init fills four text blocks and nothing in this class calls it, so the code
' that opens the window must call Init for the text to appear.
Imports System.Windows
Imports System.Windows.Controls
Public Class Erlaeuterung

  ''' <summary>
  ''' Lines are broken explicitly with vbCrLf, and a blank line between paragraphs comes from two of
  ''' them in a row.
  ''' </summary>
  Public Sub Init()
    ErlText.Text = "Die Bemessung der Leitungen unter Berücksichtigung des Spannungsfalles erfolgt nach AVB Elt, TAB und" & vbCrLf &
                   "DIN 18015 Teil 1. Maßgebend für die Berechnung ist die Nennstromstärke der vorgeschalteten" & vbCrLf &
                   "Überstrom-Schutzeinrichtung." & vbCrLf & vbCrLf &
                   "Nach AVB Elt §12(5) darf der Spannungsfall in der Leitung vom Ende des Hausanschlusses bis zum Zähler" & vbCrLf &
                   "nicht mehr als 0,5% betragen. Diese Leitung ist in DIN 18015 unter Ziffer 2.3 als Hauptleitung definiert." & vbCrLf & vbCrLf &
                   "Über die Festlegungen in AVB Elt hinaus ist nach Ziffer 7.1(1) für die Leitung von der Übergabestelle" & vbCrLf &
                   "des EVU bis zu den Messeinrichtungen folgender Spannungsfall zulässig:"
    ' The last sentence here stops at "nach der" and is finished by ErlText6, so the two strings
    ' must be edited together.
    ErlText5.Text = "Der Spannungsfall in der elektrischen Anlage hinter der Messeinrichtung soll nach DIN 18015 Teil 1" & vbCrLf &
                    "Ziffer 4.3.1(6) 3% nicht überschreiten." & vbCrLf & vbCrLf &
                    "Die Festlegungen in AVB Elt, TAB und DIN 18015 Teil 1 stehen in Einklang mit der Bestimmung" & vbCrLf &
                    "DIN VDE 0100 Teil 520/11.85, nach der"
    ErlText6.Text = "vom Schnittpunkt zwischen Verteilungsnetz und Verbraucheranlage bis zum Anschlusspunkt" & vbCrLf &
                    "eines Verbrauchsmittels (Steckdose oder Geräteanschlussklemmen) der Spannungsfall nicht" & vbCrLf &
                    "größer als 4% der Nennspannung des Netzes sein soll."
    ' States the assumptions behind the values shown: 30 °C ambient temperature and a single cable
    ' laid directly in masonry or concrete (method C).
    ErlText7.Text = "In der Darstellung zum Spannungsfall wird von einer Umgebungstemperatur von 30°C ausgegangen." & vbCrLf &
                    "Bei den Berechnungen wird die Verlegung einer einzelnen Leitung der Verlegeart C berücksichtigt. Die" & vbCrLf &
                    "Verlegeart C besagt eine Verlegung von ein- oder mehradrigen Kabeln bzw. Mantelleitungen direkt im" & vbCrLf &
                    "Mauerwerk oder Beton. Bei Häufung, bei abweichender Umgebungstemperatur oder anderer Verlegeart" & vbCrLf &
                    "sind Umrechnungsfaktoren zu berücksichtigen."
  End Sub

  ''' <summary>
  ''' The handler only closes the window and sets no other state.
  ''' </summary>
  Private Sub pbOk_Click(sender As Object, e As RoutedEventArgs) Handles pbOk.Click
    Me.Close()
  End Sub


End Class
