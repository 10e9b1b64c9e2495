Partial Public Class PE_L1
    
    '''<summary>
    '''TN_Canvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents TN_Canvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''TN_verbundenCanvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents TN_verbundenCanvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''TN_unterbrochenCanvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents TN_unterbrochenCanvas As Global.System.Windows.Controls.Canvas
    
    '''<summary>
    '''myUnterbrecher-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents myUnterbrecher As Global.KFI.Unterbrecher
    
    '''<summary>
    '''TT_IT_Canvas-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents TT_IT_Canvas As Global.System.Windows.Controls.Canvas
End Class
