Partial Public Class PE_L7
    
    '''<summary>
    '''verbundenCanvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents verbundenCanvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''unterbrochenCanvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents unterbrochenCanvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''myUnterbrecher-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents myUnterbrecher As Global.KFI.Unterbrecher
End Class
