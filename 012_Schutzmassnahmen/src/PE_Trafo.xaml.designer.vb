Partial Public Class PE_Trafo
    
    '''<summary>
    '''System_TN_TT-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren in die .xaml-Code-Behind-Datei verschieben.
    '''</remarks>
    Friend WithEvents System_TN_TT As Global.System.Windows.Controls.Canvas
End Class
