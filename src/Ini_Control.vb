''' <summary>
''' Reads and writes INI keys through the ANSI Win32 profile functions.
''' </summary>
Public Class Ini_Control

    'Dichiarazione delle funzioni API per la gestione dei file .ini

    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" ( _
    ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Integer, _
    ByVal lpFileName As String) _
    As Integer

    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" ( _
    ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal lpString As String, _
    ByVal lpFileName As String) _
    As Integer

    ' Ritorna il valore sKey della sezione sSetion all' interno del file sIniFile specificato
    Public Function GetFromINI(ByVal sSection As String, _
        ByVal sKey As String, _
        ByVal sDefault As String, _
        ByVal sIniFile As String) As Object
        Dim lRes As Long
        'Dichiarazione delle variabili locali usate dal metodo GetFromINI
        Dim sTemp As String
        ' The API fills this buffer, so longer values come back cut to 254 characters.
        sTemp = Space(255)
        lRes = GetPrivateProfileString( _
        sSection, _
        sKey, _
        sDefault, _
        sTemp, _
        Len(sTemp), _
        sIniFile)
        ' Keeps only the text before the null terminator the API writes after the value or
        ' default.
        GetFromINI = Left(sTemp, InStr(sTemp, Chr(0)) - 1)
    End Function

    ' Scrive il valore sValue di sKey della sezione sSetion all' interno del file sIniFile specificato
    Public Function AddToINI(ByVal sSection As String, _
        ByVal sKey As String, _
        ByVal sValue As String, _
        ByVal sIniFile As String) As Boolean
        'Dichiarazione delle variabili locali usate dal metodo AddToINI
        Dim lRes As Long
        ' Scrive la chiave sKey sezione sSection specificata
        lRes = WritePrivateProfileString( _
        sSection, _
        sKey, _
        sValue, _
        sIniFile)
        ' The API returns zero when the write fails.
        AddToINI = lRes <> 0
    End Function

End Class
