' Loads the program's settings from the INI file at Config.IniFilePath into properties and lookup
' tables, and probes a serial port. LoadSettings must run before any lookup member, because it
' alone creates the Systems, NodeTypes and SATypes dictionaries; until then those members throw
' NullReferenceException. Single values come from individual keys, while the three table sections
' are read whole and split into entries. PortNumber differs from the other properties: assigning
' it writes the value straight back to the file, and CheckUSBPort falls back to it when no port is
' passed.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.Constants

Namespace DrabeBex
Public Class ApplicationConfig
    Inherits Config

    ''' <summary>
    ''' System codes of [System Settings] whose setting layout the program names. Any other code
    ''' uses the 5XG layout.
    ''' </summary>
    Public Enum System As Integer
        KE4 = 5
    End Enum

    ''' <summary>
    ''' ProcessingFlag bits beside 1 (no log), 2 (no switch settings), 4 (serial code) and &amp;H80
    ''' (password accepted).
    ''' </summary>
    Public Enum Processing As Byte
        Inspec = &H8
    End Enum

#Region "Properties"
    ''' <summary>
    ''' Backing field for PortNumber; LoadSettings writes this field directly, so loading the port
    ''' does not trigger the setter's write back to the file.
    ''' </summary>
    Private _PortNumber As String

    Public Property OutputFolder As String
    Public Property LogLevel As ModuleCommon.Level
    Public Property LogPath As String
    Public Property LogCount As Integer
    Public Property DebugFlag As Boolean
    Public Property ProcessingFlag As Byte
    Public Property CountFlag As Boolean
    Public Property ReturnFlag As Boolean
    Public Property PortNumber As String
        Set(v As String)
            _PortNumber = v
            ' Each assignment is persisted at once under [Communication Settings] Port; no
            ' separate save step is needed.
            Config.WritePrivateProfileString("Communication Settings", "Port", _PortNumber, IniFilePath)
        End Set
        Get
            Return _PortNumber
        End Get
    End Property
    Public Property Bps As Integer
    Public Property Language As String

    Public Property Systems As Dictionary(Of Integer, Tuple(Of String, String))
    ''' <summary>
    ''' Default indexer: config(5) returns the key stored for system code 5, or an empty string for
    ''' an unknown code.
    ''' </summary>
    Default Public ReadOnly Property SystemKey(Code As Integer) As String
        Get
            If Me.Systems.ContainsKey(Code) Then
                Return Me.Systems(Code).Item1
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property SystemName(Code As Integer) As String
        Get
            If Me.Systems.ContainsKey(Code) Then
                Return Me.Systems(Code).Item2
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property NodeTypes As Dictionary(Of Integer, Tuple(Of String, String, Integer))
    Public ReadOnly Property NodeKey(Code As Integer) As String
        Get
            If Me.NodeTypes.ContainsKey(Code) Then
                Return Me.NodeTypes(Code).Item1
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property NodeName(Code As Integer) As String
        Get
            If Me.NodeTypes.ContainsKey(Code) Then
                Return Me.NodeTypes(Code).Item2
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property SATypes As Dictionary(Of Byte, Tuple(Of Integer, String))
    ''' <summary>
    ''' Code is narrowed to Byte before the lookup, so a value outside 0–255 throws
    ''' OverflowException instead of returning 0.
    ''' </summary>
    Public ReadOnly Property SANo(Code As Integer) As Integer
        Get
            If Me.SATypes.ContainsKey(CType(Code, Byte)) Then
                Return Me.SATypes(CType(Code, Byte)).Item1
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property SAName(Code As Integer) As String
        Get
            If Me.SATypes.ContainsKey(CType(Code, Byte)) Then
                Return Me.SATypes(CType(Code, Byte)).Item2
            Else
                Return "-"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reverse lookup: scans SATypes for the first entry whose number equals Index and returns its
    ''' byte code. A miss returns 0, which cannot be told apart from an entry whose code is 0; with
    ''' repeated numbers the first in enumeration order wins.
    ''' </summary>
    Public ReadOnly Property SA(Index As Integer) As Byte
        Get
            For Each Code As Byte In Me.SATypes.Keys
                If Me.SATypes(Code).Item1 = Index Then
                    Return Code
                End If
            Next
            Return 0
        End Get
    End Property

#End Region

#Region "Methods"
    Public Overrides Function LoadSettings() As Boolean
        Try
            ' One 1024-character buffer serves every string key; each read overwrites it, so each
            ' value is copied out with ToString before the next read.
            Dim buff As New StringBuilder(1024)
            Dim section As String
            Dim row As String()
            Dim cols As String()

            Config.GetPrivateProfileString("Application Settings", "Output", "", buff, buff.Capacity, Config.IniFilePath)
            Me.OutputFolder = buff.ToString
            ' Only the stored value 1 counts as on; a missing key or any other number gives False.
            Me.ReturnFlag = (Config.GetPrivateProfileInt("Application Settings", "Return", 0, Config.IniFilePath) = 1)
            Me.DebugFlag = (Config.GetPrivateProfileInt("Application Settings", "Debug", 0, Config.IniFilePath) = 1)
            Me.CountFlag = (Config.GetPrivateProfileInt("Application Settings", "Count", 0, Config.IniFilePath) = 1)
            Config.GetPrivateProfileString("Application Settings", "Language", "ja-JP", buff, buff.Capacity, Config.IniFilePath)
            Me.Language = buff.ToString
            ' CByte throws for a stored number outside 0–255, which ends loading with False.
            Me.ProcessingFlag = CByte(Config.GetPrivateProfileInt("Application Settings", "Processing", 0, Config.IniFilePath))

            Me.Systems = New Dictionary(Of Integer, Tuple(Of String, String))
            ' The section call returns entries separated by null characters; pre-filling the
            ' buffer with nulls lets TrimEnd strip the unused tail before splitting on Chr(0). A
            ' section longer than 1024 characters is cut off.
            Dim systems As String = New String(Chr(0), 1024)
            Config.GetPrivateProfileSection("System Settings", systems, 1024, Config.IniFilePath)
            section = systems.TrimEnd(Chr(0))
            If Not String.IsNullOrEmpty(section) Then
                row = section.Split(Chr(0))
                For Each sysRow As String In row
                    ' Splitting on both '=' and ',' turns "5=KE4,Name" into code 5, key "KE4" and
                    ' name "Name". Too few fields, a non-numeric code or a repeated code throws,
                    ' and LoadSettings returns False.
                    cols = sysRow.Split("="c, ","c)
                    Me.Systems.Add(Convert.ToInt32(cols(0)), Tuple.Create(Of String, String)(cols(1), cols(2)))
                Next
            End If

            Me.NodeTypes = New Dictionary(Of Integer, Tuple(Of String, String, Integer))
            Dim nodes As String = New String(Chr(0), 1024)
            Config.GetPrivateProfileSection("Node Settings", nodes, 1024, Config.IniFilePath)
            section = nodes.TrimEnd(Chr(0))
            If Not String.IsNullOrEmpty(section) Then
                row = section.Split(Chr(0))
                For Each node As String In row
                    cols = node.Split("="c, ","c)
                    ' Same layout plus a fourth integer field: "3=A,Name,2" stores code 3 as ("A",
                    ' "Name", 2).
                    Me.NodeTypes.Add(Convert.ToInt32(cols(0)), Tuple.Create(Of String, String, Integer)(cols(1), cols(2), Convert.ToInt32(cols(3))))
                Next
            End If

            Me.SATypes = New Dictionary(Of Byte, Tuple(Of Integer, String))
            Dim sas As String = New String(Chr(0), 1024)
            Config.GetPrivateProfileSection("SA Settings", sas, 1024, Config.IniFilePath)
            section = sas.TrimEnd(Chr(0))
            If Not String.IsNullOrEmpty(section) Then
                row = section.Split(Chr(0))
                For Each sa As String In row
                    cols = sa.Split("="c, ","c)
                    ' The SA code is hexadecimal: "1A=3,Name" stores key 26 with number 3; a code
                    ' above FF fails in CByte.
                    Me.SATypes.Add(CByte(Convert.ToInt32(cols(0), &H10)), Tuple.Create(Of Integer, String)(Convert.ToInt32(cols(1)), cols(2)))
                Next
            End If

            Me.Bps = Config.GetPrivateProfileInt("Communication Settings", "BPS", 115200, Config.IniFilePath)
            Config.GetPrivateProfileString("Communication Settings", "Port", "", buff, buff.Capacity, Config.IniFilePath)
            _PortNumber = buff.ToString()

            Me.LogLevel = CType(Config.GetPrivateProfileInt("Log Settings", "Level", 0, Config.IniFilePath), ModuleCommon.Level)
            Me.LogCount = Config.GetPrivateProfileInt("Log Settings", "Count", 0, Config.IniFilePath)
            ' The log path is fixed under the executable's folder rather than read from the INI; a
            ' backslash is added only when the folder path lacks one.
            Me.LogPath = My.Application.Info.DirectoryPath & If(Microsoft.VisualBasic.Right(My.Application.Info.DirectoryPath, 1) = "\", "", "\") & "log\operation.log"

            ' These run last, after every value above is set; an exception from either also makes
            ' LoadSettings return False.
            Call ModuleCommon.LogInitialize()
            Call ModuleCommon.SettingsMakeFolder()
        Catch ex As Exception
            ' Every failure is logged and reported as False; properties assigned before the
            ' failure keep their new values.
            My.Application.Log.WriteException(ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Tests a port by opening it at 15625 baud, 8 data bits, even parity, one stop bit and no
    ''' handshake, then writing one zero byte. True means only that open and write succeeded;
    ''' nothing is read back. An empty Port falls back to PortNumber, and if that is empty too the
    ''' result is False without touching any port.
    ''' </summary>
    Public Function CheckUSBPort(Optional Port As String = "") As Boolean
        Dim serial As New Ports.SerialPort()
        Dim flag As Boolean = False
        If String.IsNullOrEmpty(Port) Then
            If String.IsNullOrEmpty(Me.PortNumber) Then Return False
            Port = Me.PortNumber
        End If
        serial.PortName = Port
        serial.BaudRate = 15625
        serial.DataBits = 8
        serial.Parity = Ports.Parity.Even
        serial.StopBits = Ports.StopBits.One
        serial.Handshake = Ports.Handshake.None
        serial.RtsEnable = False
        If serial.IsOpen Then serial.Close()
        Try
            serial.Open()
            Dim send As Byte() = New Byte(0) {}
            send(0) = &H0
            serial.Write(send, 0, 1)
            flag = True
        Catch ex As Exception
            ' Open or write failures are logged at ERR level and leave flag False.
            ModuleCommon.LogEntry(ModuleCommon.Level.ERR, ex.Message, "")
        Finally
            ' Closing in Finally releases the port whether or not the write succeeded, so a later
            ' check can open it again.
            serial.Close()
        End Try
        Return flag
    End Function

#End Region

End Class
End Namespace
