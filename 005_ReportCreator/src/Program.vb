' Main takes the last command-line argument as a file path and passes it to CaricaScheda, imported
' from CreazioneScheda; the module also publicly declares kernel32 and advapi32 entry points with
' registry constants.
Imports ReportCreator.CreazioneScheda
Module Program
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilSec As Integer)
    Public Const HKEY_CURRENT_USER = &H80000001
    ''' <summary>
    ''' The RegOpenKeyExA alias selects the ANSI entry point; the opened key handle comes back
    ''' through phkResult, and a return of ERROR_SUCCESS (0) means it worked.
    ''' </summary>
    Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
    Public Declare Function RegSetValueEx Lib "advapi32.dll" Alias "RegSetValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal Reserved As Integer, ByVal dwType As Integer, ByRef lpData As Object, ByVal cbData As Integer) As Integer
    ''' <summary>
    ''' Each handle obtained from RegOpenKeyEx is released through this call.
    ''' </summary>
    Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
    Public Const SYNCHRONIZE = &H100000
    Public Const READ_CONTROL = &H20000
    Public Const STANDARD_RIGHTS_READ = (READ_CONTROL)
    Public Const STANDARD_RIGHTS_WRITE = (READ_CONTROL)
    Public Const STANDARD_RIGHTS_EXECUTE = (READ_CONTROL)
    Public Const STANDARD_RIGHTS_REQUIRED = &HF0000
    Public Const STANDARD_RIGHTS_ALL = &H1F0000
    Public Const KEY_QUERY_VALUE = &H1
    Public Const KEY_SET_VALUE = &H2
    Public Const KEY_CREATE_SUB_KEY = &H4
    Public Const KEY_ENUMERATE_SUB_KEYS = &H8
    Public Const KEY_NOTIFY = &H10
    Public Const KEY_CREATE_LINK = &H20
    Public Const KEY_READ = True
    Public Const KEY_WRITE = True
    Public Const KEY_EXECUTE = True
    Public Const KEY_ALL_ACCESS = True
    Public Const ERROR_SUCCESS As Short = 0
    Public Const REG_SZ As Short = 1

    Sub Main()
        Dim strFile As String
        Dim intVolte As Integer = 0
        ' Each argument overwrites strFile, so for the arguments "a.txt b.txt" the last one,
        ' "b.txt", is kept and intVolte ends at 2.
        For Each comandLine As String In My.Application.CommandLineArgs
            strFile = comandLine
            intVolte += 1
        Next

        ' With no arguments the loop never runs, so strFile is still Nothing when passed here.
        CaricaScheda(strFile)

    End Sub

End Module
