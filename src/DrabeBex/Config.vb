' Declares the kernel32 INI-file functions the settings code calls, and supplies the INI file path
' plus overridable load and save hooks for subclasses.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace DrabeBex
Public Class Config
    ''' <summary>
    ''' ini操作系宣言
    ''' </summary>
    <DllImport("KERNEL32.DLL")>
    Public Shared Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)>
    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Auto)>
    Public Shared Function GetPrivateProfileInt(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    End Function

    <DllImport("KERNEL32.DLL", CharSet:=CharSet.Unicode)>
    Public Shared Function GetPrivateProfileSection(ByVal appName As String, ByVal returnedString As String, ByVal bufferSize As Integer, ByVal fileName As String) As Integer
    End Function

    ''' <summary>
    ''' DrabeBex.ini in the executable's folder; the backslash is added only when the folder path
    ''' does not already end with one.
    ''' </summary>
    Public Shared ReadOnly Property IniFilePath() As String
        Get
            Return My.Application.Info.DirectoryPath & If(Microsoft.VisualBasic.Right(My.Application.Info.DirectoryPath, 1) = "\", "", "\") & "DrabeBex.ini"
        End Get
    End Property

    ''' <summary>
    ''' The base hooks do no work: LoadSettings reports True and the two config methods return -1,
    ''' so a subclass overrides them for real loading or saving.
    ''' </summary>
    Public Overridable Function LoadSettings() As Boolean
        Return True
    End Function

    Public Overridable Function LoadConfigSettings() As Integer
        Return -1
    End Function

    Public Overridable Function SaveConfigSettings() As Integer
        Return -1
    End Function
End Class
End Namespace
