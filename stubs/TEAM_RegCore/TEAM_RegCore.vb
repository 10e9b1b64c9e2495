' Stand-in for the licence library TEAM_RegCore, which can't be had here. Only the members that
' InstromKernel.Anwendung and the registration client call. It refuses always: no key, licence file
' or stored state is accepted, checkLicenceState answers an expired demo, the readers return
' Nothing with iERROR set, nothing is stored. Crypt is a real round trip with the given key.

''' <summary>
''' Never created by this stand-in: callers cannot make one and no reader returns one.
''' </summary>
Public Class Licence
    Private ReadOnly _UserData As New UserData
    Private ReadOnly _Licensee As String = ""
    Private ReadOnly _ProductDescription As String = ""
    Private ReadOnly _EncryptedData As String = ""

    Private Sub New()
    End Sub

    Public Function getUserData() As UserData
        Return _UserData
    End Function

    Public Function getLicensee() As String
        Return _Licensee
    End Function

    Public Function getProductDescription() As String
        Return _ProductDescription
    End Function

    Public Function getEncryptedData() As String
        Return _EncryptedData
    End Function
End Class

Public Class UserData
    Private ReadOnly _Text As String = ""

    Public Function getUserName() As String
        Return _Text
    End Function

    Public Function getUserSurname() As String
        Return _Text
    End Function

    Public Function getCompanyName() As String
        Return _Text
    End Function

    Public Function getCompanyDepartment() As String
        Return _Text
    End Function

    Public Function getUserAdress() As String
        Return _Text
    End Function

    Public Function getUserLocation() As String
        Return _Text
    End Function

    Public Function getUserEmail() As String
        Return _Text
    End Function

    Public Function getUserID() As String
        Return _Text
    End Function

    Public Function getUserHardwareKey() As String
        Return _Text
    End Function
End Class

Public Class LicenceManager

    ''' <summary>
    ''' Both naming sets of the callers: the program's and the registration client's.
    ''' </summary>
    Public Enum enumRegState
        RegisteredUser = 0
        ValidDemo = 1
        InvalidDemo = 2
        WrongRegistration = 3
        NewInstallation = 4
        stateRegValide = RegisteredUser
        stateDemoValide = ValidDemo
        stateDemoExpired = InvalidDemo
        stateError = WrongRegistration
        stateNotRegYet = NewInstallation
    End Enum

    ''' <summary>
    ''' Error code of the last refusal: 1 key, 2 licence file, 3 stored licence, 4 store.
    ''' </summary>
    Public Shared iERROR As Integer = 0

    ''' <summary>
    ''' No licence and no demo period are known, so the answer is always an expired demo.
    ''' </summary>
    Public Shared Function checkLicenceState(ByVal server As String, ByVal product As String, ByVal demoDays As Integer, ByRef licensedFor As String, ByRef restDays As Integer, ByRef lic As Licence) As enumRegState
        licensedFor = ""
        restDays = 0
        lic = Nothing
        Return enumRegState.InvalidDemo
    End Function

    ''' <summary>
    ''' True: the stand-in writes nothing, so it needs no write right.
    ''' </summary>
    Public Shared Function isRegistryWritePermission() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Starts no demo: nothing is stored, so the store is refused.
    ''' </summary>
    Public Shared Sub startDemoMode(ByVal product As String)
        iERROR = 4
    End Sub

    Public Shared Function readLicenceFromReg(ByVal product As String) As Licence
        iERROR = 3
        Return Nothing
    End Function

    Public Shared Function writeLicenceToReg(ByVal lic As Licence, ByVal product As String) As Boolean
        iERROR = 4
        Return False
    End Function

    Public Shared Function getLicenceFromEncryptedData(ByVal key As String, ByVal licensee As String, ByVal product As String) As Licence
        iERROR = 1
        Return Nothing
    End Function

    Public Shared Function readLicenceFromFile(ByVal path As String, ByRef user As UserData, ByVal product As String) As Licence
        iERROR = 2
        Return Nothing
    End Function
End Class

''' <summary>
''' AES with the SHA-256 hash of the key; the text travels as Base64.
''' </summary>
Public Class Crypt
    Private Shared Function NeuesAes(ByVal key As String) As System.Security.Cryptography.Aes
        Dim a As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
        Using sha As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            a.Key = sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))
        End Using
        a.IV = New Byte(15) {}
        Return a
    End Function

    Public Shared Function Encrypt(ByVal text As String, ByVal key As String) As String
        Dim b As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
        Using a As System.Security.Cryptography.Aes = NeuesAes(key), t As System.Security.Cryptography.ICryptoTransform = a.CreateEncryptor()
            Return Convert.ToBase64String(t.TransformFinalBlock(b, 0, b.Length))
        End Using
    End Function

    Public Shared Function Decrypt(ByVal text As String, ByVal key As String) As String
        Dim b As Byte() = Convert.FromBase64String(text)
        Using a As System.Security.Cryptography.Aes = NeuesAes(key), t As System.Security.Cryptography.ICryptoTransform = a.CreateDecryptor()
            Return System.Text.Encoding.UTF8.GetString(t.TransformFinalBlock(b, 0, b.Length))
        End Using
    End Function
End Class
