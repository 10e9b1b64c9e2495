''' <summary>
''' Holds a fixed ID, text, image base name and U_Hoehe value plus a settable DefaultValue, and
''' builds image file names from the base name for clsControlTools.GetImageSchutzmassnahmen.
''' </summary>
Public Class clsKoerperkontaktItem
    Private intId As Integer
    Private strText As String
    Private dblDefaultValue As Double
    ''' <summary>
    ''' Backs U_Hoehe and is assigned only in the constructor.
    ''' </summary>
    Private dblU_Heohe As Double
    Private ImageName As String = Nothing
    ''' <summary>
    ''' Only DefaultValue can change after construction.
    ''' </summary>
    Public Sub New(intIdInit As Integer, strTextInit As String, ImageName As String, DefaultValueInit As Double, U_Hoehe As Double)
        intId = intIdInit
        strText = strTextInit
        dblDefaultValue = DefaultValueInit
        dblU_Heohe = U_Hoehe
        ' Me is required because the parameter ImageName shadows the field; without it the
        ' parameter would be assigned to itself and the field would stay Nothing.
        Me.ImageName = ImageName
    End Sub
    Public ReadOnly Property U_Hoehe As Double
        Get
            Return dblU_Heohe
        End Get
    End Property
    ''' <summary>
    ''' Loads "&lt;ImageName&gt;.png". With no ImageName that is ".png".
    ''' </summary>
    Public ReadOnly Property Image As System.Windows.Media.ImageSource
        Get
            Return clsControlTools.GetImageSchutzmassnahmen(ImageName & ".png")
        End Get
    End Property
    ''' <summary>
    ''' Overload by parameter that loads "&lt;ImageName&gt;_&lt;Stufe&gt;.png", e.g.
    ''' "hand_fuss_2.png" for Stufe 2.
    ''' </summary>
    Public ReadOnly Property Image(Stufe As Integer) As System.Windows.Media.ImageSource
        Get
            ' Stufe is not range-checked, so 0 or a negative level still builds a name such as
            ' "hand_fuss_0.png".
            Return clsControlTools.GetImageSchutzmassnahmen(ImageName & "_" & Stufe.ToString & ".png")
        End Get
    End Property
    Public ReadOnly Property Text As String
        Get
            Return strText
        End Get
    End Property
    Public Property DefaultValue As Double
        Get
            Return dblDefaultValue
        End Get
        Set(value As Double)
            ' Any Double is accepted unchecked, including negatives and NaN.
            dblDefaultValue = value
        End Set
    End Property
    Public ReadOnly Property ID As Integer
        Get
            Return intId
        End Get
    End Property
End Class
