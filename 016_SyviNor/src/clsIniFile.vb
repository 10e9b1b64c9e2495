''' <summary>
''' Reads and writes values in one INI file through the Win32 GetPrivateProfileStringA and
''' WritePrivateProfileStringA calls, using the path given to the constructor. The string readers
''' copy into a 255-character buffer and fall back to the caller's default when the API copies
''' nothing or an exception occurs. Integer and double readers build on GetIniEntry and convert with
''' Visual Basic's implicit conversions or Val. Writers pass every value to SetIniEntry as text.
''' Array readers split a comma-separated value with StringToArray into caller-allocated arrays and
''' return the item count or -1.
''' </summary>
Public Class clsIniFile
    ''' <summary>
    ''' Passed as lpFileName to every read and write, and set once by the constructor.
    ''' </summary>
    Private FullName As String

#Region "API-Functions"
    ' These are the Windows API functions to read and write INI file values

    ' Write a private profile string:
    Declare Function WritePrivateProfileStringA Lib "kernel32" (ByVal lpApplicationName As String, _
         ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ' Read a private profile string
    Declare Function GetPrivateProfileStringA Lib "kernel32" (ByVal lpApplicationName As String, _
         ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpRetString As String, _
         ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End Region

    Public Sub New(ByVal IniFileName As String)
        FullName = IniFileName
    End Sub

#Region "Basic Routines"
    Public Function GetIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As String) As String
        Try
            Dim Res As String = New String(" "c, 255)    ' Buffer must be large enough for the return value
            ' The API returns the number of characters copied, so 0 means an empty stored value or
            ' a missing entry with an empty default; both yield DefaultEntry. Otherwise the buffer
            ' holds, for example, "abc" + Chr(0) + 251 spaces. RTrim removes the spaces and Left
            ' removes the Chr(0). Longer values come back cut to the buffer size.
            If GetPrivateProfileStringA(Section, Entry, DefaultEntry, Res, 255, FullName) = 0 Then
                ' Error: an empty string seems to be returned even when the entry does not exist
                GetIniEntry = DefaultEntry
            Else
                ' The string returned is terminated with Chr(0):
                GetIniEntry = Left(RTrim(Res), Len(RTrim(Res)) - 1)
            End If
        Catch
            GetIniEntry = DefaultEntry
        End Try
    End Function
    Public Function GetIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As String, ByRef IsDefault As Boolean) As String
        Try
            Dim Res As String = New String(" "c, 255)    ' Buffer must be large enough for the return value
            If GetPrivateProfileStringA(Section, Entry, DefaultEntry, Res, 255, FullName) = 0 Then
                ' Error: an empty string seems to be returned even when the entry does not exist
                GetIniEntry = DefaultEntry
                ' IsDefault is also True when the entry exists but is empty.
                IsDefault = True
            Else
                ' The string returned is terminated with Chr(0):
                GetIniEntry = Left(RTrim(Res), Len(RTrim(Res)) - 1)
                IsDefault = False
            End If
        Catch
            IsDefault = True
            GetIniEntry = DefaultEntry
        End Try
    End Function

    Function SetIniEntry(ByVal Section As String, ByVal Entry As String, ByVal Value As String) As Boolean
        Try
            ' The API returns 0 on failure and non-zero on success.
            If WritePrivateProfileStringA(Section, Entry, Value, FullName) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch
            Return False
        End Try
    End Function
#End Region

#Region "Integer-Entries"
    Public Function GetIntIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As Integer) As Integer
        Try
            ' DefaultEntry goes in as text and the result is converted to Integer implicitly. Text
            ' such as "abc" throws, so the Catch returns DefaultEntry.
            GetIntIniEntry = GetIniEntry(Section, Entry, DefaultEntry)
        Catch
            GetIntIniEntry = DefaultEntry
        End Try
    End Function
    Public Function GetIntIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As Integer, ByRef IsDefault As Boolean) As Integer
        Try
            GetIntIniEntry = GetIniEntry(Section, Entry, DefaultEntry, IsDefault)
        Catch
            ' IsDefault is also set when the entry exists but is not numeric.
            IsDefault = True
            GetIntIniEntry = DefaultEntry
        End Try
    End Function

    Public Function GetCombiIniEntry(ByVal Section As String, ByVal SpecialEntry As String, ByVal GlobalEntry As String, ByVal DefaultEntry As Integer) As Integer
        Try
            Dim r As String
            Dim IsDefault As Boolean
            ' "???" acts as a sentinel. If SpecialEntry is missing, empty or literally "???", the
            ' GlobalEntry value is read instead, with DefaultEntry as its fallback. Example: with
            ' no SpecialEntry and GlobalEntry=7, the result is 7.
            r = GetIniEntry(Section, SpecialEntry, "???", IsDefault)
            If r = "???" Then
                r = GetIniEntry(Section, GlobalEntry, DefaultEntry, IsDefault)
            End If
            ' r is converted to Integer here, so non-numeric text ends in the Catch and returns
            ' DefaultEntry.
            Return r
        Catch
            Return DefaultEntry
        End Try
    End Function

    Public Function SetIntIniEntry(ByVal Section As String, ByVal Entry As String, ByVal Value As Integer) As Boolean
        Try
            ' The Integer is written in its text form, for example 42 as "42".
            Return SetIniEntry(Section, Entry, Value)
        Catch
            Return False
        End Try
    End Function

#End Region

#Region "Double-Entries"
    Public Function GetDblIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As Double) As Double
        Try
            ' Val reads only a dot as the decimal separator and returns 0 instead of throwing, so
            ' commas are replaced first. A value or default written as "2,5" therefore reads as
            ' 2.5, but non-numeric text gives 0, not DefaultEntry.
            GetDblIniEntry = Val(Replace(GetIniEntry(Section, Entry, DefaultEntry), ",", "."))
        Catch
            GetDblIniEntry = DefaultEntry
        End Try
    End Function

    Public Function SetDblIniEntry(ByVal Section As String, ByVal Entry As String, ByVal Value As Double) As Boolean
        Try
            ' The Double becomes text in the current culture's format, which GetDblIniEntry can
            ' read back through its comma replacement.
            Return SetIniEntry(Section, Entry, Value)
        Catch
            Return False
        End Try
    End Function

#End Region

#Region "Array-Entries"
    Public Function GetArrayStringIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As String, ByVal EntryArray() As String) As Integer
        Try
            Dim Res As String = New String(" "c, 255)    ' Buffer must be large enough for the return value
            ' The read and Chr(0) trimming are the same as in GetIniEntry, and the result is then
            ' split on commas.
            If GetPrivateProfileStringA(Section, Entry, DefaultEntry, Res, 255, FullName) = 0 Then
                ' Error: an empty string seems to be returned even when the entry does not exist
                Res = DefaultEntry
            Else
                ' The string returned is terminated with Chr(0):
                Res = Left(RTrim(Res), Len(RTrim(Res)) - 1)
            End If

            ' EntryArray is filled in place, and its size limits how many items are kept.
            Return StringToArray(Res, ",", EntryArray)

        Catch
            Return -1
        End Try
    End Function

    Public Function GetArrayIntegerIniEntry(ByVal Section As String, ByVal Entry As String, ByVal DefaultEntry As String, ByVal EntryArray() As Integer) As Integer
        Try
            ' The temporary array has the same size, so the split count never exceeds EntryArray's
            ' capacity.
            Dim TmpList(UBound(EntryArray)) As String
            Dim AnzEntries As Integer = GetArrayStringIniEntry(Section, Entry, DefaultEntry, TmpList)
            For i = 0 To AnzEntries - 1
                ' Each item is converted to Integer implicitly. A non-numeric item makes the
                ' function return -1 with the earlier elements already written. If the split
                ' returned -1, the loop does not run.
                EntryArray(i) = TmpList(i)
            Next
            Return AnzEntries

        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Splits s at each delimiter into astr from index 0 and returns the number of slots filled.
    ''' Only one character after each match is skipped, so delimeter is expected to be a single
    ''' character. Example: "1,2,3" into 5 slots gives 3 items, "" gives one empty item, and "1,"
    ''' gives "1" and "" (2 items).
    ''' </summary>
    Public Function StringToArray(ByVal s As String, ByVal delimeter As String, ByVal astr() As String) As Integer
        Try
            Dim intnextpos As Integer
            Dim UpperBound = UBound(astr)
            Dim Count As Integer = 0

            Do
                ' Stops once every slot up to UBound is used and drops the remaining text. For
                ' example, "1,2,3" into 2 slots keeps "1" and "2" and returns 2.
                If Count > UpperBound Then Exit Do

                intnextpos = InStr(s, delimeter)
                If intnextpos > 0 Then
                    astr(Count) = Left(s, intnextpos - 1)
                    Count = Count + 1
                    s = Mid(s, intnextpos + 1)
                Else
                    ' The last piece, after which no delimiter remains, fills the next slot.
                    astr(Count) = s
                    Return Count + 1
                End If
            Loop
            Return Count
        Catch
            Return -1
        End Try
    End Function
#End Region

End Class
