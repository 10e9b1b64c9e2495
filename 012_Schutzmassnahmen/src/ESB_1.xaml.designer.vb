<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ESB_1
    Inherits Schutzmassnahmen.ESB_Base
    Implements System.Windows.Markup.IComponentConnector
    
    '''<summary>
    '''LayoutRoot-Objekt.
    '''</summary>
    Friend WithEvents LayoutRoot As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_Stromschiene-Objekt.
    '''</summary>
    Friend WithEvents Canvas_Stromschiene As System.Windows.Controls.Canvas
    
    '''<summary>
    '''U_0-Objekt.
    '''</summary>
    Friend WithEvents U_0 As KFI.BildText
    
    '''<summary>
    '''X_T-Objekt.
    '''</summary>
    Friend WithEvents X_T As KFI.BildText
    
    '''<summary>
    '''R_1-Objekt.
    '''</summary>
    Friend WithEvents R_1 As KFI.BildText
    
    '''<summary>
    '''R_4-Objekt.
    '''</summary>
    Friend WithEvents R_4 As KFI.BildText
    
    '''<summary>
    '''Canvas_Stromschiene_FehlerB-Objekt.
    '''</summary>
    Friend WithEvents Canvas_Stromschiene_FehlerB As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_Stromschiene_FehlerA-Objekt.
    '''</summary>
    Friend WithEvents Canvas_Stromschiene_FehlerA As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_Stromschiene_N-Objekt.
    '''</summary>
    Friend WithEvents Canvas_Stromschiene_N As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_R1PE-Objekt.
    '''</summary>
    Friend WithEvents Canvas_R1PE As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_1PE-Objekt.
    '''</summary>
    Friend WithEvents R_1PE As KFI.BildText
    
    '''<summary>
    '''Canvas_R4PE-Objekt.
    '''</summary>
    Friend WithEvents Canvas_R4PE As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_4PE-Objekt.
    '''</summary>
    Friend WithEvents R_4PE As KFI.BildText
    
    '''<summary>
    '''Canvas_7bPE-Objekt.
    '''</summary>
    Friend WithEvents Canvas_7bPE As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_7bPE-Objekt.
    '''</summary>
    Friend WithEvents R_7bPE As KFI.BildText
    
    '''<summary>
    '''Canvas_VerbraucherA-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherA As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherA_dreiphasig-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherA_dreiphasig As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherA_dreiphasig_fehler-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherA_dreiphasig_fehler As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherA_einphasig-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherA_einphasig As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherA_einphasig_fehler-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherA_einphasig_fehler As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_7a-Objekt.
    '''</summary>
    Friend WithEvents R_7a As KFI.BildText
    
    '''<summary>
    '''Canvas_ST-Objekt.
    '''</summary>
    Friend WithEvents Canvas_ST As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_7aPE-Objekt.
    '''</summary>
    Friend WithEvents R_7aPE As KFI.BildText
    
    '''<summary>
    '''R_K-Objekt.
    '''</summary>
    Friend WithEvents R_K As KFI.BildText
    
    '''<summary>
    '''R_ST-Objekt.
    '''</summary>
    Friend WithEvents R_ST As KFI.BildText
    
    '''<summary>
    '''Canvas_FehlerA-Objekt.
    '''</summary>
    Friend WithEvents Canvas_FehlerA As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_Fa-Objekt.
    '''</summary>
    Friend WithEvents R_Fa As KFI.BildText
    
    '''<summary>
    '''Canvas_ZPA-Objekt.
    '''</summary>
    Friend WithEvents Canvas_ZPA As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_ZPA-Objekt.
    '''</summary>
    Friend WithEvents R_ZPA As KFI.BildText
    
    '''<summary>
    '''Canvas_VerbraucherB-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherB As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherB_dreiphasig-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherB_dreiphasig As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherB_dreiphasig_fehler-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherB_dreiphasig_fehler As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherB_einphasig-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherB_einphasig As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_VerbraucherB_einphasig_fehler-Objekt.
    '''</summary>
    Friend WithEvents Canvas_VerbraucherB_einphasig_fehler As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_7b-Objekt.
    '''</summary>
    Friend WithEvents R_7b As KFI.BildText
    
    '''<summary>
    '''Canvas_FehlerB-Objekt.
    '''</summary>
    Friend WithEvents Canvas_FehlerB As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_Fb-Objekt.
    '''</summary>
    Friend WithEvents R_Fb As KFI.BildText
    
    '''<summary>
    '''Canvas_ET-Objekt.
    '''</summary>
    Friend WithEvents Canvas_ET As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_ET_IT-Objekt.
    '''</summary>
    Friend WithEvents Canvas_ET_IT As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_ET_TT_TN-Objekt.
    '''</summary>
    Friend WithEvents Canvas_ET_TT_TN As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_ET-Objekt.
    '''</summary>
    Friend WithEvents R_ET As KFI.BildText
    
    '''<summary>
    '''Canvas_EI-Objekt.
    '''</summary>
    Friend WithEvents Canvas_EI As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_EI_TT_IT-Objekt.
    '''</summary>
    Friend WithEvents Canvas_EI_TT_IT As System.Windows.Controls.Canvas
    
    '''<summary>
    '''Canvas_EI_TN-Objekt.
    '''</summary>
    Friend WithEvents Canvas_EI_TN As System.Windows.Controls.Canvas
    
    '''<summary>
    '''R_16-Objekt.
    '''</summary>
    Friend WithEvents R_16 As KFI.BildText
    
    '''<summary>
    '''R_EI-Objekt.
    '''</summary>
    Friend WithEvents R_EI As KFI.BildText
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/Schutzmassnahmen;component/controls/ersatzschaltbilder/esb_1.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Friend Function _CreateDelegate(ByVal delegateType As System.Type, ByVal handler As String) As System.[Delegate]
        Return System.[Delegate].CreateDelegate(delegateType, Me, handler)
    End Function
    
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.LayoutRoot = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 2) Then
            Me.Canvas_Stromschiene = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 3) Then
            Me.U_0 = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 4) Then
            Me.X_T = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 5) Then
            Me.R_1 = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 6) Then
            Me.R_4 = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 7) Then
            Me.Canvas_Stromschiene_FehlerB = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 8) Then
            Me.Canvas_Stromschiene_FehlerA = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 9) Then
            Me.Canvas_Stromschiene_N = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 10) Then
            Me.Canvas_R1PE = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 11) Then
            Me.R_1PE = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 12) Then
            Me.Canvas_R4PE = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 13) Then
            Me.R_4PE = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 14) Then
            Me.Canvas_7bPE = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 15) Then
            Me.R_7bPE = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 16) Then
            Me.Canvas_VerbraucherA = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 17) Then
            Me.Canvas_VerbraucherA_dreiphasig = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 18) Then
            Me.Canvas_VerbraucherA_dreiphasig_fehler = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 19) Then
            Me.Canvas_VerbraucherA_einphasig = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 20) Then
            Me.Canvas_VerbraucherA_einphasig_fehler = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 21) Then
            Me.R_7a = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 22) Then
            Me.Canvas_ST = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 23) Then
            Me.R_7aPE = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 24) Then
            Me.R_K = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 25) Then
            Me.R_ST = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 26) Then
            Me.Canvas_FehlerA = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 27) Then
            Me.R_Fa = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 28) Then
            Me.Canvas_ZPA = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 29) Then
            Me.R_ZPA = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 30) Then
            Me.Canvas_VerbraucherB = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 31) Then
            Me.Canvas_VerbraucherB_dreiphasig = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 32) Then
            Me.Canvas_VerbraucherB_dreiphasig_fehler = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 33) Then
            Me.Canvas_VerbraucherB_einphasig = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 34) Then
            Me.Canvas_VerbraucherB_einphasig_fehler = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 35) Then
            Me.R_7b = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 36) Then
            Me.Canvas_FehlerB = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 37) Then
            Me.R_Fb = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 38) Then
            Me.Canvas_ET = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 39) Then
            Me.Canvas_ET_IT = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 40) Then
            Me.Canvas_ET_TT_TN = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 41) Then
            Me.R_ET = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 42) Then
            Me.Canvas_EI = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 43) Then
            Me.Canvas_EI_TT_IT = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 44) Then
            Me.Canvas_EI_TN = CType(target,System.Windows.Controls.Canvas)
            Return
        End If
        If (connectionId = 45) Then
            Me.R_16 = CType(target,KFI.BildText)
            Return
        End If
        If (connectionId = 46) Then
            Me.R_EI = CType(target,KFI.BildText)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
