''' <summary>
''' Reads and writes string values in Focus.ini, located in the process's current working directory,
''' through the Win32 private-profile calls, so the file's location depends on the directory the
''' program was started in. ReadIni passes a 1024-character buffer and keeps only as many characters
''' as the API reports copied. A missing key therefore yields the given default, and longer values
''' come back cut short.
''' </summary>
Module modINI
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String,
        ByVal lpKeyName As String,
        ByVal lpString As String,
        ByVal lpFileName As String) As Integer

    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String,
        ByVal lpKeyName As String,
        ByVal lpDefault As String,
        ByVal lpReturnedString As String,
        ByVal nSize As Integer,
        ByVal lpFileName As String) As Integer

    Public Sub writeIni(Section As String, ParamName As String, ParamVal As String)
        Dim result As Integer
        Dim INIFile As String

        INIFile = Environment.CurrentDirectory & "\Focus.ini"

        result = WritePrivateProfileString(Section, ParamName, ParamVal, INIFile)
    End Sub

    Public Function ReadIni(Section As String, ParamName As String, ParamDefault As String) As String
        Dim value As String
        Dim INIFile As String
        Dim size As Long

        INIFile = Environment.CurrentDirectory & "\Focus.ini"

        value = Space$(1024)
        size = GetPrivateProfileString(Section, ParamName, ParamDefault, value, Len(value), INIFile)
        ReadIni = Left(value, CInt(size))
    End Function
End Module
