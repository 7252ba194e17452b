' Parses one fail-history record received as a byte packet and exposes its times, error lists and
' formatted sensor values. Create reads the node code from the header, builds the node-specific
' subclass by name, copies the packet into RawData and calls Analize, which decodes the usage and
' operation times and flags which of three stored snapshots (current, Harf, One) hold data.
' Snapshot positions depend on DataSize, which reads the command byte at offset 0, so RawData must
' be filled first. ContentsTable stays empty until Analize has run.
Imports System.Collections.Generic
Imports System.Data

Namespace DrabeBex
Public Class FailRecord
    Public Shared Function Create(data As Byte(), len As Integer) As FailRecord
        Dim tid As String = ModuleCommon.AppInfo.NodeKey(data(OFFSET_HEADER_NODE))
        ' The concrete type is chosen by name: node key "X" creates DrabeBex.FailRecordX. An
        ' unknown node code gives an empty key, so the name is the base class name. A key with no
        ' matching type makes GetType return Nothing and CreateInstance throw.
        Dim obj As FailRecord = CType(Activator.CreateInstance(Type.[GetType]("DrabeBex.FailRecord" & tid)), FailRecord)
        ' Array.Copy throws if len exceeds the source array or COM_SIZE (256), the size of
        ' RawData.
        Array.Copy(data, 0, obj.RawData, 0, len)
        obj.Node = data(OFFSET_HEADER_NODE)
        If Not obj.Analize() Then Return Nothing
        Return obj
    End Function

    Public Sub New()
        Me.CurrentErrors = New List(Of String)()
        Me.PreHarfErrors = New List(Of String)()
        Me.PreOneErrors = New List(Of String)()
    End Sub

#Region "Constans"
    Public Const REC_SIZE As Integer = &H80
    Public Const COM_SIZE As Integer = 256
    ''' <summary>
    ''' Payload starts after the seven header bytes at offsets 0–6; RecData(0) is RawData(7).
    ''' </summary>
    Public Const DAT_INDEX As Integer = &H7
    ''' <summary>
    ''' A field rather than a constant, so an instance can move the snapshot area; with 38, the
    ''' first snapshot starts at RawData(45).
    ''' </summary>
    Public REC_OFFSET As Integer = &H26
    Private Const OFFSET_HEADER_CMD As Byte = &H0
    Private Const OFFSET_HEADER_LEN As Byte = &H1
    Private Const OFFSET_HEADER_SEQ As Byte = &H3
    Private Const OFFSET_HEADER_NO As Byte = &H4
    Private Const OFFSET_HEADER_NODE As Byte = &H6

    Public Const OFFSET_CU_HISTORY_UPTIME As Byte = &H0 '4byte
    Public Const OFFSET_CU_HISTORY_USETIME As Byte = &H4 '4byte
    Public Const OFFSET_CU_HISTORY_NODESA As Byte = &H8 '1byte
    Public Const OFFSET_CU_HISTORY_SETTING As Byte = &H9 '4byte
    Public Const OFFSET_CU_HISTORY_VERCU1 As Byte = &HD 'Ver.:2byte
    Public Const OFFSET_CU_HISTORY_VERCU2 As Byte = &HF
    Public Const OFFSET_CU_HISTORY_VERCU3 As Byte = &H11
    Public Const OFFSET_CU_HISTORY_VERCU4 As Byte = &H13
    Public Const OFFSET_CU_HISTORY_VERRC1 As Byte = &H15
    Public Const OFFSET_CU_HISTORY_VERRC2 As Byte = &H17
    Public Const OFFSET_CU_HISTORY_VERRC3 As Byte = &H19
    Public Const OFFSET_CU_HISTORY_VERRC4 As Byte = &H1B
    Public Const OFFSET_CU_HISTORY_SERIALLOWER As Byte = &H1D 'BCD4byte
    Public Const OFFSET_CU_HISTORY_SERIALUPPER As Byte = &H21


    ''' <summary>
    ''' One snapshot is 63 bytes in CU records and 32 in CH; DataSize returns these and the snapshot
    ''' readers step by them.
    ''' </summary>
    Private Const CU_SNAPSHOT_SIZE As Byte = &H3F
    Private Const CH_SNAPSHOT_SIZE As Byte = &H20


    Public Const OFFSET_CH_HISTORY_UPTIME As Byte = &H0 '4byte
    Public Const OFFSET_CH_HISTORY_USETIME As Byte = &H4 '4byte
    Public Const OFFSET_CH_HISTORY_NODESA As Byte = &H8 '1byte
    Public Const OFFSET_CH_HISTORY_RESERVE1 As Byte = &H9 '1byte
    Public Const OFFSET_CH_HISTORY_SERIAL As Byte = &HA 'BCD4byte
    Public Const OFFSET_CH_HISTORY_VERSION As Byte = &HE '2byte
    Public Const OFFSET_CH_HISTORY_RESERVE2 As Byte = &H10 '8byte
    Public Const OFFSET_CH_HISTORY_SERIALUPPER As Byte = &H18 'BCD4byte
    Public Const OFFSET_CH_HISTORY_RESERVE3 As Byte = &H1D '3byte
#End Region

#Region "Properties"
    Public Property Node As Integer
    Public Property UsageTime As UInteger
    Public Property OperationTime As UInteger
    Public Property Version As String
    Public Property Serial As String
    Public Property Key As String
    Protected CurrentErrors As List(Of String)
    Protected PreHarfErrors As List(Of String)
    Protected PreOneErrors As List(Of String)
    Protected CurrentFlag As Boolean
    Protected PreHarfFlag As Boolean
    Protected PreOneFlag As Boolean
    ''' <summary>
    ''' Returns the internal array itself, so writes through it change this record.
    ''' </summary>
    Public ReadOnly Property Raws As Byte()
        Get
            Return RawData
        End Get
    End Property
    Protected RawData As Byte() = New Byte(COM_SIZE - 1) {}
    Public ReadOnly Property RowSize As Integer
        Get
            Select Case RawData(OFFSET_HEADER_CMD)
                Case ModuleCommon.DataType.CU
                    Return 235
                Case ModuleCommon.DataType.CH
                    Return 136
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    Public Shared ReadOnly Property RowSize(val As Byte) As Integer
        Get
            Select Case val
                Case ModuleCommon.DataType.CU
                    Return 235
                Case ModuleCommon.DataType.CH
                    Return 136
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    ''' <summary>
    ''' An unknown command gives 0, so Analize's snapshot loop runs zero times and all three flags
    ''' stay False.
    ''' </summary>
    Public ReadOnly Property DataSize As Integer
        Get
            Select Case RawData(OFFSET_HEADER_CMD)
                Case ModuleCommon.DataType.CU
                    Return CU_SNAPSHOT_SIZE
                Case ModuleCommon.DataType.CH
                    Return CH_SNAPSHOT_SIZE
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Picks one code to show for the current snapshot. With several current errors it prefers the
    ''' first not in PreHarfErrors, then, if Pre is given, the first not in Pre's current errors,
    ''' else the first; "..." marks that more exist. Example: current {E1, E2} with Harf {E1} gives
    ''' "E2...". One error is returned bare; none gives "-".
    ''' </summary>
    Default Public ReadOnly Property ErrorCode(Pre As FailRecord) As String
        Get
            If Not IsNothing(CurrentErrors) Then
                If CurrentErrors.Count > 1 Then
                    Dim code As String = ""
                    For Each cd In CurrentErrors
                        If Not PreHarfErrors.Contains(cd) Then
                            code = cd
                            Exit For
                        End If
                    Next
                    If String.IsNullOrEmpty(code) Then
                        If Not IsNothing(Pre) Then
                            For Each cd In CurrentErrors
                                If Not Pre.CurrentErrors.Contains(cd) Then
                                    code = cd
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    Return If(String.IsNullOrEmpty(code), CurrentErrors(0), code) & "..."
                ElseIf CurrentErrors.Count = 1 Then
                    Return CurrentErrors(0)
                End If
            End If
            Return "-"
        End Get
    End Property
    ''' <summary>
    ''' One row per list position up to the longest of the three lists, at least one; shorter lists
    ''' fill with "-". Example: counts 2, 0 and 3 give three rows with the harf column all "-".
    ''' Before Analize the table has columns but no rows.
    ''' </summary>
    Public Overridable ReadOnly Property ContentsTable(scode As Integer) As DataTable
        Get
            Dim result As New DataTable()
            result.Columns.Add("header")
            result.Columns.Add("current")
            result.Columns.Add("harf")
            result.Columns.Add("one")
            If InitialFlag Then
                Dim row As DataRow
                Dim rowmax As Integer = Me.CurrentErrors.Count
                If Me.PreHarfErrors.Count > rowmax Then rowmax = Me.PreHarfErrors.Count
                If Me.PreOneErrors.Count > rowmax Then rowmax = Me.PreOneErrors.Count
                If rowmax = 0 Then rowmax = 1 'CurrentErrorsが空、１行目はヘッダ
                For i As Integer = 0 To rowmax - 1
                    row = result.NewRow()
                    row("header") = If(i = 0, My.Resources.LogMessages.T_Code, "")
                    row("current") = If(i < Me.CurrentErrors.Count, Me.CurrentErrors(i), "-")
                    row("harf") = If(i < Me.PreHarfErrors.Count, Me.PreHarfErrors(i), "-")
                    row("one") = If(i < Me.PreOneErrors.Count, Me.PreOneErrors(i), "-")
                    result.Rows.Add(row)
                Next
            End If
            Return result
        End Get
    End Property
#End Region

#Region "Methods"
    Protected InitialFlag As Boolean = False
    ''' <summary>
    ''' Splits Value into Value \ 60 and Value Mod 60: 125 gives 2 and 5. With Flag the first part
    ''' is right-aligned to eight characters and the second padded to two digits; FFFFFFFF and above
    ''' show "--".
    ''' </summary>
    Public Shared Function IntervalString(Value As Long, Optional Flag As Boolean = False) As String
        If Value >= &HFFFFFFFFL Then Return "--"
        Dim hours As Long = Value \ 60
        Dim min As Long = Value Mod 60
        If Flag = False Then
            Return String.Format(My.Resources.LogMessages.F_TimeSpan, hours, min)
        End If
        Return String.Format("{0, 8}:{1:D2}", hours, min)
    End Function
    Protected ReadOnly Property RecData(idx As Integer) As Byte
        Get
            Return RawData(idx + FailRecord.DAT_INDEX)
        End Get
    End Property
    Protected ReadOnly Property CurrentData(idx As Integer) As Byte
        Get
            ' Snapshot n starts DataSize × n bytes after the first: for CU, byte 0 of current,
            ' Harf and One sits at RawData 45, 108 and 171.
            Return RawData(idx + FailRecord.DAT_INDEX + Me.REC_OFFSET + DataSize * 0)
        End Get
    End Property
    Protected ReadOnly Property PrevHarfData(idx As Integer) As Byte
        Get
            Return RawData(idx + FailRecord.DAT_INDEX + Me.REC_OFFSET + DataSize * 1)
        End Get
    End Property
    Protected ReadOnly Property PrevOneData(idx As Integer) As Byte
        Get
            Return RawData(idx + FailRecord.DAT_INDEX + Me.REC_OFFSET + DataSize * 2)
        End Get
    End Property
    Public Shared Function ValueString(High As Byte, Low As Byte) As String
        ' High and Low form a signed 16-bit value, so a high byte of 80h or more goes negative and
        ' prints "0.00". The count is scaled by /4095×5: 2047 gives 2.4994, printed "2.50".
        Dim val As Double = CShort((CShort(High) << 8) + Low) / &HFFF * 5.0
        Return Math.Max(Math.Round(val, 2, MidpointRounding.AwayFromZero), 0.0).ToString("0.00")
    End Function
    Public Shared Function PowerString(High As Byte, Low As Byte) As String
        ' Example: raw 1000 × 0.0233 gives "23.30".
        Dim val As Double = CShort((CShort(High) << 8) + Low) * 0.0233
        Return Math.Max(Math.Round(val, 2, MidpointRounding.AwayFromZero), 0.0).ToString("0.00")
    End Function

    Public Shared Function DictionaryString(Items As Dictionary(Of Integer, String), Key As Integer) As String
        If Items.ContainsKey(Key) Then Return Items(Key)
        Return ""
    End Function
    Public Shared Function MoterAmpereString(High As Byte, Low As Byte) As String
        ' Converts the count to volts as ValueString does, then applies (V / 19.8 − 0.005) /
        ' 0.003: raw 4095 gives 5 V and "82.51".
        Dim val As Double = (CShort((CShort(High) << 8) + Low) / &HFFF * 5.0 / 19.8 - 0.005) / 0.003
        Return Math.Max(Math.Round(val, 2, MidpointRounding.AwayFromZero), 0.0).ToString("0.00")
    End Function

    Public Shared Function ThermistorVoltageString(High As Byte, Low As Byte) As String
        ' Algebraically the result is 1/x − 273 with x = ln(rth/100)/4250 + 0.0033557; raw 2048
        ' gives vtr ≈ 2.5, rth ≈ 100 and "25". Unlike the other converters it rounds to a whole
        ' number and is not clamped at zero.
        Dim vtr As Double = CShort((CShort(High) << 8) + Low) * 5 / &HFFF
        Dim rth As Double = vtr / 5 * 100 / (1 - (vtr / 5))
        Return Math.Round((1 - 273 * (Math.Log(rth / 100, Math.E) / 4250 + 0.003355704697986577)) / (Math.Log(rth / 100, Math.E) / 4250 + 0.003355704697986577), 0, MidpointRounding.AwayFromZero).ToString()
    End Function

    Public Shared Function VcanAmpereString(High As Byte, Low As Byte) As String
        ' Equals volts × 0.4: raw 4095 gives "2.00".
        Dim val As Double = CShort((CShort(High) << 8) + Low) * (5 / &HFFF) / 750 * 300
        Return Math.Max(Math.Round(val, 2, MidpointRounding.AwayFromZero), 0.0).ToString("0.00")
    End Function

    Public Overridable Function Analize() As Boolean
        ' Both times are little-endian 32-bit values: bytes 10 27 00 00 at RecData 0–3 give
        ' UsageTime 10000.
        Me.UsageTime = Me.RecData(3)
        Me.UsageTime = (Me.UsageTime << 8) + Me.RecData(2)
        Me.UsageTime = (Me.UsageTime << 8) + Me.RecData(1)
        Me.UsageTime = (Me.UsageTime << 8) + Me.RecData(0)
        Me.OperationTime = Me.RecData(7)
        Me.OperationTime = (Me.OperationTime << 8) + Me.RecData(6)
        Me.OperationTime = (Me.OperationTime << 8) + Me.RecData(5)
        Me.OperationTime = (Me.OperationTime << 8) + Me.RecData(4)
        Me.CurrentFlag = False
        Me.PreHarfFlag = False
        Me.PreOneFlag = False
        ' A snapshot counts as holding data if any of its bytes differs from FFh; an all-FFh block
        ' leaves its flag False.
        Dim INI As Byte = &HFF
        ' The loop reads the DataSize bytes of each snapshot. For CU the last byte read is 171 + 62
        ' = 233, the byte before the checksum of a 235-byte row.
        For i As Integer = 0 To Me.DataSize - 1
            If Me.CurrentData(i) <> INI Then Me.CurrentFlag = True
            If Me.PrevHarfData(i) <> INI Then Me.PreHarfFlag = True
            If Me.PrevOneData(i) <> INI Then Me.PreOneFlag = True
        Next
        ' The base version always accepts the record; an override returning False makes Create
        ' return Nothing.
        Me.InitialFlag = True
        Return True
    End Function

#End Region
End Class
End Namespace
