' Module-level state and helpers shared by the program: the global config objects, a mutex that
' serialises log writes, and enums for log level, check result and log record type. CreateFolder
' builds a folder path one level at a time. LogInitialize rotates the numbered "operation.*" files
' in the log folder, and LogEntry appends one comma-separated line per call to AppInfo.LogPath.
' The numeric values of Level are also used as the index into LogEntry's level-name array.
Imports System.Threading

Namespace DrabeBex
Public Module ModuleCommon
    Public AppInfo As New ApplicationConfig
    Public SettingInfo As New ConfigSetting
    Public LogMtx As New Mutex
    Public ConnectNode As Integer
    Public SysCode As Integer

    Public Enum Level As Integer
        DBG = 0
        INF
        ERR
    End Enum
    Public Enum CheckResult As Integer
        None = 0
        OK
        NG
    End Enum
    ''' <summary>
    ''' The reply code that starts a log record: CU for an ACT unit, CH for an RC channel.
    ''' </summary>
    Public Enum DataType As Byte
        CU = &HF1
        CH = &HF2
    End Enum

    Public Function CreateFolder(Name As String) As Boolean
        Dim FolderNames() As String
        Dim RetVal As Boolean
        Dim FolderPath As String = ""

        RetVal = True
        ' The name is split on backslashes and each growing prefix is created in turn. For
        ' example, "C:\a\b" creates "C:\", "C:\a\" and "C:\a\b\". An existing folder returns True
        ' without changes, and any exception returns False.
        If (System.IO.Directory.Exists(Name) = False) Then
            ' なければ，フォルダを作成する
            FolderNames = Name.Split("\"c)
            FolderPath = ""
            Try
                For i = 0 To FolderNames.Length - 1
                    FolderPath &= FolderNames(i) & "\"
                    If (System.IO.Directory.Exists(FolderPath) = False) Then
                        System.IO.Directory.CreateDirectory(FolderPath)
                    End If
                Next
            Catch ex As Exception
                RetVal = False
            End Try
        End If
        Return RetVal
    End Function

    Public Sub LogInitialize()
        Dim LogFolder As String = My.Application.Info.DirectoryPath
        Dim SearchFile() As String

        'ログファイルのカウントで登録している数を超えるものが
        ' あれば削除する。それよりも小さいものはカウントを1ずらす。
        LogFolder &= "\log\"
        If System.IO.File.Exists(LogFolder) = False Then
            CreateFolder(LogFolder)
        End If

        ' ログファイルと同じ名前で数字のついたものがあれば削除
        If AppInfo.LogCount > 0 Then
            ' The file whose suffix equals LogCount is removed first, so the oldest file is not
            ' renamed past the limit.
            If System.IO.File.Exists(AppInfo.LogPath & "." & AppInfo.LogCount.ToString) Then
                System.IO.File.Delete(AppInfo.LogPath & "." & AppInfo.LogCount.ToString)
            End If
        End If
        ' 最後は数字の大きいものに1を加算。ファイリングカウントより大きいものは削除
        SearchFile = System.IO.Directory.GetFiles(LogFolder, "operation.*")
        ' Shorter names first, so operation.log.10 sorts after operation.log.9. Descending order
        ' renames larger suffixes before smaller ones are moved onto them.
        SearchFile = SearchFile.OrderBy(Function(f) f.Length).ThenBy(Function(f) f).ToArray()
        Array.Reverse(SearchFile)
        For Each FilePath In SearchFile
            ' A LogCount of 0 deletes every matching file instead of keeping a history.
            If AppInfo.LogCount = 0 Then
                ' 0なら全部削除
                System.IO.File.Delete(FilePath)
            ElseIf FilePath.EndsWith(AppInfo.LogCount.ToString) Then
                System.IO.File.Delete(FilePath)
            Else
                Dim LogCount As Integer
                ' A numeric suffix is bumped by one, so "operation.log.2" becomes
                ' "operation.log.3". A non-numeric suffix such as "log" gets ".1" appended, so
                ' "operation.log" becomes "operation.log.1".
                If Integer.TryParse(FilePath.Substring(FilePath.LastIndexOf(".") + 1), LogCount) = True Then
                    System.IO.File.Move(FilePath, FilePath.Substring(0, FilePath.LastIndexOf(".")) + "." + (LogCount + 1).ToString)
                Else
                    System.IO.File.Move(FilePath, FilePath + ".1")
                End If
            End If
        Next


    End Sub

    Public Sub LogEntry(Lev As Level, EntryString As String, Optional FuncString As String = "")
        Dim LogLine As String
        Dim LevelString() As String = {"DBG,", "INF,", "ERR,"}
        Dim Wr As System.IO.StreamWriter

        ' Entries below AppInfo.LogLevel are dropped. Lev also indexes LevelString, so ERR (2)
        ' writes "ERR,".
        If Lev >= AppInfo.LogLevel Then
            ' ログ出力が必要な場合
            ' 排他制御をする
            LogMtx.WaitOne()
            Try
                Wr = New System.IO.StreamWriter(AppInfo.LogPath, True, System.Text.Encoding.GetEncoding("shift_jis"))

                ' Each line has the form date,time.milliseconds,LEVEL,function,text, and the file
                ' is opened in append mode for every entry.
                LogLine = Now.ToString("yyyy/MM/dd,HH:mm:ss.fff,")

                LogLine &= LevelString(Lev)
                LogLine &= FuncString & ","
                LogLine &= EntryString

                Wr.WriteLine(LogLine)
                Wr.Close()
            Catch ex As Exception

            End Try
            ' ミューテックス解放
            LogMtx.ReleaseMutex()
        End If
    End Sub

    Public Sub SettingsMakeFolder()
        Dim RootFolder As String = My.Application.Info.DirectoryPath
        ' The settings folder lives under the application's own directory.
        RootFolder &= "\ConfigSettings\"
        If System.IO.File.Exists(RootFolder) = False Then
            CreateFolder(RootFolder)
        End If
    End Sub

End Module
End Namespace
