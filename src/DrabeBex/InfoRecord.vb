Namespace DrabeBex
''' <summary>
''' Records of the settings jobs: the unit's setting bytes read by Information, and the result of a
''' Setting, Initialize or Serial write.
''' </summary>
Public Class InfoRecord
    Implements ICommand

    ''' <summary>
    ''' Values for CollectControl.ExecInformation.
    ''' </summary>
    Public Enum TypeDiagnose As Integer
        Config = CollectControl.INF_DIPSW
    End Enum

    Private Const SERIAL_SIZE As Integer = 16

    ''' <summary>
    ''' The bytes the unit runs with now, keys 0 to 3.
    ''' </summary>
    Public Property OperateConfig As New Dictionary(Of Integer, Byte)
    ''' <summary>
    ''' The stored bytes, keys 0 to 3, that a Setting job writes.
    ''' </summary>
    Public Property MemoryConfig As New Dictionary(Of Integer, Byte)
    Public Property SettingFlag As Boolean
    Public Property ExecProcess As CollectControl.Process
    Public Property SerialCode As String
    Public Property SettingResults As ModuleCommon.CheckResult

    ''' <summary>
    ''' -1 until the unit's system code has been taken.
    ''' </summary>
    Public Property SystemCode As Integer = -1 Implements ICommand.SystemCode

    Public ReadOnly Property IsNew As Boolean Implements ICommand.IsNew
        Get
            Return SystemCode < 0
        End Get
    End Property

    ''' <summary>
    ''' An information reply (&amp;HF4) holds its type, the four running bytes and the four stored
    ''' bytes. Every other reply holds one result byte, 0 for OK.
    ''' </summary>
    Public Sub Add(frame As Byte(), length As Integer) Implements ICommand.Add
        If frame(0) = &HF4 Then
            For i As Integer = 0 To 3
                OperateConfig(i) = frame(4 + i)
                MemoryConfig(i) = frame(8 + i)
            Next
        Else
            SettingResults = If(frame(3) = 0, ModuleCommon.CheckResult.OK, ModuleCommon.CheckResult.NG)
        End If
    End Sub

    ''' <summary>
    ''' A Setting job sends the four stored bytes, a Serial job the code padded with zeros to
    ''' sixteen bytes.
    ''' </summary>
    Public Function CommandData(buffer As Byte(), offset As Integer) As Integer Implements ICommand.CommandData
        If ExecProcess = CollectControl.Process.Serial Then
            Dim code As Byte() = Text.Encoding.ASCII.GetBytes(If(SerialCode, ""))
            For i As Integer = 0 To SERIAL_SIZE - 1
                buffer(offset + i) = If(i < code.Length, code(i), CByte(0))
            Next
            Return SERIAL_SIZE
        End If
        For i As Integer = 0 To 3
            buffer(offset + i) = MemoryConfig(i)
        Next
        Return 4
    End Function
End Class
End Namespace
