Partial Public Class PE_ZPA
    
    '''<summary>
    '''verbundenCanvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents verbundenCanvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''einphasig_verbunden-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents einphasig_verbunden As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''dreiphasig_verbunden-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents dreiphasig_verbunden As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''myUnterbrecher-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents myUnterbrecher As Global.KFI.Unterbrecher
End Class
