' Decodes and encodes a packed configuration block, held as a dictionary of bytes keyed from 0 to
' 3, for two device layouts, and translates error codes into text. The table-building
' AnalizeConfig walks every item of the layout that SysCode selects. For each item it pulls out
' the bit field with AnalizeConfig or AnalizeConfig_5XG, names it with ConfigTitle or
' ConfigTitle_5XG, and looks up a display string in ConfigDataList or ConfigDataList_5XG.
' SetConfig and SetConfig_5XG go the other way and return a copy with one field overwritten. The
' 5XG read and title helpers take a ConfigType, but they treat it by ordinal as the ConfigType_5XG
' member in the same position, so both enums' member orders act as shared state. Error-code
' translation goes through a single instance that loads a tab-separated file once, when it is
' constructed.
Namespace DrabeBex
''' <summary>
''' All config helpers are Shared and need no instance. Only ConvertErrorCode depends on the
''' instance state, which is reached through Instance.
''' </summary>
Public Class LogTools
    ''' <summary>
    ''' Items of the KE4 layout. Members take implicit values 0 to 10, and Enum.GetValues returns
    ''' them in that numeric order, so this order sets the row order of the table AnalizeConfig
    ''' builds.
    ''' </summary>
    Enum ConfigType
        ShiftPose
        ShiftDirect
        ThrottleReady
        BackingThrottle
        OngoingThrottle
        ThrottleDirect
        Engine34
        BackingStroke
        BackingShift
        OngoingShift
        OngoingThrottleStroke
    End Enum
    ''' <summary>
    ''' Items of the 5XG layout, with implicit values 0 to 11. AnalizeConfig_5XG and ConfigTitle_5XG
    ''' receive these cast to ConfigType and match them by ordinal: Ivs arrives as ShiftPose,
    ''' ShiftPose arrives as BackingThrottle, and so on. Inserting or reordering a member here
    ''' silently shifts which bit field and title each item gets.
    ''' </summary>
    Enum ConfigType_5XG
        Ivs
        NeutralSignal
        ShiftFeedback
        ShiftPose
        ThrottleReady
        BackingThrottle
        OngoingThrottle
        Engine34
        BackingStroke
        OngoingVoltOut
        OngoingPwmOut
        OngoingAmpOut
    End Enum
    ''' <summary>
    ''' Builds a table with one row per item of the active layout: its title, the raw field value
    ''' and the matching display text. Config must contain keys 0 to 3, or the per-item readers
    ''' throw KeyNotFoundException.
    ''' </summary>
    Public Shared Function AnalizeConfig(Config As Dictionary(Of Integer, Byte)) As DataTable
        '各項目を分解する
        Dim CT As New DataTable
        ' The columns are added without a type, so DataColumn defaults them to String and the
        ' integer in "raw" is stored as text.
        CT.Columns.Add("item")
        CT.Columns.Add("raw")
        CT.Columns.Add("value")
        Dim lst As List(Of KeyValuePair(Of Integer, String))
        Dim n As Integer '抽出データの詳細位置
        Dim dr As DataRow

        ' When SysCode is KE4 the ConfigType layout is used; any other value uses the 5XG layout.
        If SysCode = ApplicationConfig.System.KE4 Then
            '5XC
            For Each v As ConfigType In System.Enum.GetValues(GetType(ConfigType))
                ' One row per enum value, in ascending numeric order, which is declaration order
                ' here.
                dr = CT.NewRow
                dr("item") = ConfigTitle(v)  '項目名
                ' Calls the per-item overload with the same name, which returns the extracted bit
                ' field as an Integer.
                dr("raw") = AnalizeConfig(Config, v)  '生データ
                lst = ConfigDataList(v)
                ' The "raw" cell holds text, so this comparison is late-bound and converts the
                ' text back to a number before matching it against each key. FindIndex returns the
                ' first matching entry or -1.
                n = lst.FindIndex(Function(kvp As KeyValuePair(Of Integer, String)) kvp.Key = dr.Item("raw"))
                ' Raw values that have no entry in the list show as "-". For example, a KE4
                ' BackingStroke raw of 3 has no entry, because that list only holds 0 to 2.
                dr("value") = If(n <> -1, lst(n).Value, "-")
                CT.Rows.Add(dr)
            Next
        Else
            '5XG
            For Each v As ConfigType_5XG In System.Enum.GetValues(GetType(ConfigType_5XG))
                dr = CT.NewRow
                ' The 5XG value is cast to ConfigType by ordinal. For example, ConfigType_5XG.Ivs
                ' (0) arrives as ConfigType.ShiftPose (0), and ConfigTitle_5XG maps that case to
                ' the IVS title.
                dr("item") = ConfigTitle_5XG(CType(v, ConfigType))  '項目名
                dr("raw") = AnalizeConfig_5XG(Config, CType(v, ConfigType))  '生データ
                ' Unlike the two calls above, the value list is chosen with the ConfigType_5XG
                ' value itself, with no cast.
                lst = ConfigDataList_5XG(v)
                n = lst.FindIndex(Function(kvp As KeyValuePair(Of Integer, String)) kvp.Key = dr.Item("raw"))
                dr("value") = If(n <> -1, lst(n).Value, "-")
                CT.Rows.Add(dr)
            Next
        End If

        ' The table always has 11 rows for KE4 or 12 rows for 5XG, whatever the byte contents.
        Return CT
    End Function
    ''' <summary>
    ''' Extracts one KE4 field by masking a byte and shifting it down to bit 0. Example with
    ''' Config(0) = &amp;H05: ShiftPose gives (5 And 6) &gt;&gt; 1 = 2, which the list shows as 4
    ''' seconds, and ShiftDirect gives 5 And 1 = 1, which shows as "PUSH".
    ''' </summary>
    Public Shared Function AnalizeConfig(Config As Dictionary(Of Integer, Byte), Type As ConfigType) As Integer
        Dim v As Integer = 0
        Select Case Type
            Case ConfigType.ShiftPose
                ' Byte 0: bits 1 and 2 form a value from 0 to 3, and bit 0 is ShiftDirect.
                v = (Config(0) And &H6) >> 1
            Case ConfigType.ShiftDirect
                v = Config(0) And &H1
            Case ConfigType.ThrottleReady
                ' Byte 1 packs five single-bit flags in bits 7 to 3 and BackingStroke in bits 0
                ' and 1. Bit 2 is not read.
                v = (Config(1) And &H80) >> 7
            Case ConfigType.BackingThrottle
                v = (Config(1) And &H40) >> 6
            Case ConfigType.OngoingThrottle
                v = (Config(1) And &H20) >> 5
            Case ConfigType.ThrottleDirect
                v = (Config(1) And &H10) >> 4
            Case ConfigType.Engine34
                v = (Config(1) And &H8) >> 3
            Case ConfigType.BackingStroke
                ' A two-bit field can be 0 to 3, but ConfigDataList only lists 0 to 2.
                v = Config(1) And &H3
            Case ConfigType.BackingShift
                ' Byte 2 is split into nibbles: the high nibble is BackingShift here, and the low
                ' nibble is OngoingShift below. Each nibble ranges from 0 to 15, while the lists
                ' only cover 0 to 7.
                v = Config(2) >> 4
            Case ConfigType.OngoingShift
                v = Config(2) And &HF
            Case ConfigType.OngoingThrottleStroke
                ' Byte 3 is taken whole, from 0 to 255.
                v = Config(3)
            ' Any other value leaves v at 0.
            Case Else

        End Select
        Return v
    End Function
    ''' <summary>
    ''' Reads a 5XG field. The parameter is typed ConfigType, but each case stands for the
    ''' ConfigType_5XG member with the same ordinal, which is the form AnalizeConfig passes in. The
    ''' case labels therefore do not name the field being read.
    ''' </summary>
    Public Shared Function AnalizeConfig_5XG(Config As Dictionary(Of Integer, Byte), Type As ConfigType) As Integer
        Dim v As Integer = 0
        Select Case Type
            ' Ordinal 0 is Ivs, bit 7 of byte 0. Ordinals 1 and 2 below are NeutralSignal and
            ' ShiftFeedback, bits 6 and 5.
            Case ConfigType.ShiftPose
                v = (Config(0) And &H80) >> 7
            Case ConfigType.ShiftDirect
                v = (Config(0) And &H40) >> 6
            Case ConfigType.ThrottleReady
                v = (Config(0) And &H20) >> 5
            Case ConfigType.BackingThrottle
                ' Ordinal 3 is the 5XG ShiftPose, which uses the same bits 1 and 2 of byte 0 as
                ' the KE4 layout.
                v = (Config(0) And &H6) >> 1
            Case ConfigType.OngoingThrottle
                ' Ordinals 4 to 7 are ThrottleReady, BackingThrottle, OngoingThrottle and Engine34
                ' in byte 1, at bits 7, 6, 5 and 3.
                v = (Config(1) And &H80) >> 7
            Case ConfigType.ThrottleDirect
                v = (Config(1) And &H40) >> 6
            Case ConfigType.Engine34
                v = (Config(1) And &H20) >> 5
            Case ConfigType.BackingStroke
                v = (Config(1) And &H8) >> 3
            Case ConfigType.BackingShift
                ' Ordinal 8 is BackingStroke, bits 0 and 1 of byte 1. Only 0 and 1 have display
                ' text, so 2 and 3 show as "-".
                v = Config(1) And &H3
            Case ConfigType.OngoingShift
                ' Ordinal 9 is OngoingVoltOut, the low six bits of byte 2 (0 to 63). The list
                ' covers 0 to 31.
                v = Config(2) And &H3F
            Case ConfigType.OngoingThrottleStroke
                ' Ordinal 10 is OngoingPwmOut, the top three bits of byte 3 (0 to 7). The list
                ' covers 0 to 3. For example, &H60 gives 3.
                v = (Config(3) And &HE0) >> 5
            ' Ordinal 11 has no ConfigType member, so the case is written as a cast of
            ' OngoingAmpOut. It reads the low five bits of byte 3 (0 to 31), and the list covers 0
            ' to 25.
            Case CType(ConfigType_5XG.OngoingAmpOut, ConfigType)
                v = (Config(3) And &H1F)
        End Select
        Return v
    End Function
    ''' <summary>
    ''' Returns the localized KE4 item name from the LogMessages resources, or an empty string for a
    ''' value outside the enum.
    ''' </summary>
    Public Shared Function ConfigTitle(Type As ConfigType) As String
        Dim v As String = ""
        Select Case Type
            Case ConfigType.ShiftPose
                v = My.Resources.LogMessages.C_ShiftPose
            Case ConfigType.ShiftDirect
                v = My.Resources.LogMessages.C_ShiftDirect
            Case ConfigType.ThrottleReady
                v = My.Resources.LogMessages.C_TReady
            Case ConfigType.BackingThrottle
                v = My.Resources.LogMessages.C_BackingT
            Case ConfigType.OngoingThrottle
                v = My.Resources.LogMessages.C_OngoingT
            Case ConfigType.ThrottleDirect
                v = My.Resources.LogMessages.C_TDirect
            Case ConfigType.Engine34
                v = My.Resources.LogMessages.C_Engine34
            Case ConfigType.BackingStroke
                v = My.Resources.LogMessages.C_BackingS
            Case ConfigType.BackingShift
                v = My.Resources.LogMessages.C_BackingSS
            Case ConfigType.OngoingShift
                v = My.Resources.LogMessages.C_OngoingSS
            Case ConfigType.OngoingThrottleStroke
                v = My.Resources.LogMessages.C_OngoingTS
            Case Else

        End Select
        Return v
    End Function
    ''' <summary>
    ''' Same ordinal convention as AnalizeConfig_5XG: the ConfigType case labels pick the title of
    ''' the ConfigType_5XG member at that position. For example, BackingThrottle (3) yields the
    ''' ShiftPose title.
    ''' </summary>
    Public Shared Function ConfigTitle_5XG(Type As ConfigType) As String
        Dim v As String = ""
        Select Case Type
            Case ConfigType.ShiftPose
                v = My.Resources.LogMessages.C_IVS
            Case ConfigType.ShiftDirect
                v = My.Resources.LogMessages.C_NeutralSignal
            Case ConfigType.ThrottleReady
                v = My.Resources.LogMessages.C_ShiftFeedback
            Case ConfigType.BackingThrottle
                v = My.Resources.LogMessages.C_ShiftPose
            Case ConfigType.OngoingThrottle
                v = My.Resources.LogMessages.C_TReady
            Case ConfigType.ThrottleDirect
                v = My.Resources.LogMessages.C_BackingT
            Case ConfigType.Engine34
                v = My.Resources.LogMessages.C_OngoingT
            Case ConfigType.BackingStroke
                v = My.Resources.LogMessages.C_Engine34
            Case ConfigType.BackingShift
                v = My.Resources.LogMessages.C_BackingS
            Case ConfigType.OngoingShift
                v = My.Resources.LogMessages.C_OngoingVoltOut
            Case ConfigType.OngoingThrottleStroke
                v = My.Resources.LogMessages.C_OngoingPwmOut
            ' Ordinal 11 exists only in ConfigType_5XG, hence the cast. Values outside 0 to 11
            ' return an empty string.
            Case CType(ConfigType_5XG.OngoingAmpOut, ConfigType)
                v = My.Resources.LogMessages.C_OngoingAmpOut
        End Select
        Return v
    End Function
    ''' <summary>
    ''' Lookup table from a raw KE4 field value (the key) to its display text. Order matters only
    ''' for iteration, because AnalizeConfig searches by key.
    ''' </summary>
    Public Shared Function ConfigDataList(Type As ConfigType) As List(Of KeyValuePair(Of Integer, String))
        Dim lst As New List(Of KeyValuePair(Of Integer, String))
        Select Case Type
            Case ConfigType.ShiftPose
                ' Each entry formats its number into the CV_Sec resource pattern. Raw 0 to 3 step
                ' by 2, giving 0, 2, 4 and 6.
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Sec, "0")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Sec, "2")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_Sec, "4")))
                lst.Add(New KeyValuePair(Of Integer, String)(3, String.Format(My.Resources.LogMessages.CV_Sec, "6")))
            Case ConfigType.ShiftDirect
                lst.Add(New KeyValuePair(Of Integer, String)(0, "PULL"))
                lst.Add(New KeyValuePair(Of Integer, String)(1, "PUSH"))
            Case ConfigType.ThrottleReady
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Sec, "0")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Sec, "1")))
            Case ConfigType.BackingThrottle
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Nonlinear1))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Nonlinear2))
            Case ConfigType.OngoingThrottle
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Linear))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Nonlinear))
            Case ConfigType.ThrottleDirect
                lst.Add(New KeyValuePair(Of Integer, String)(0, "PULL"))
                lst.Add(New KeyValuePair(Of Integer, String)(1, "PUSH"))
            Case ConfigType.Engine34
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_LeftRightShift))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Lever))
            Case ConfigType.BackingStroke
                ' Raw 3 is absent, so a field value of 3 displays as "-".
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Percent, "60")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Percent, "80")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_Percent, "100")))
            Case ConfigType.BackingShift
                ' Keys are not in value order: raw 0 means 34, 1 to 5 mean 24 to 32 and 6 to 7
                ' mean 36 to 38, each 2 apart. Raw 8 to 15, which the nibble can hold, have no
                ' entry.
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_mm, "24")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_mm, "26")))
                lst.Add(New KeyValuePair(Of Integer, String)(3, String.Format(My.Resources.LogMessages.CV_mm, "28")))
                lst.Add(New KeyValuePair(Of Integer, String)(4, String.Format(My.Resources.LogMessages.CV_mm, "30")))
                lst.Add(New KeyValuePair(Of Integer, String)(5, String.Format(My.Resources.LogMessages.CV_mm, "32")))
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_mm, "34")))
                lst.Add(New KeyValuePair(Of Integer, String)(6, String.Format(My.Resources.LogMessages.CV_mm, "36")))
                lst.Add(New KeyValuePair(Of Integer, String)(7, String.Format(My.Resources.LogMessages.CV_mm, "38")))
            Case ConfigType.OngoingShift
                ' Same mapping as BackingShift, applied to the low nibble of byte 2.
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_mm, "24")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_mm, "26")))
                lst.Add(New KeyValuePair(Of Integer, String)(3, String.Format(My.Resources.LogMessages.CV_mm, "28")))
                lst.Add(New KeyValuePair(Of Integer, String)(4, String.Format(My.Resources.LogMessages.CV_mm, "30")))
                lst.Add(New KeyValuePair(Of Integer, String)(5, String.Format(My.Resources.LogMessages.CV_mm, "32")))
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_mm, "34")))
                lst.Add(New KeyValuePair(Of Integer, String)(6, String.Format(My.Resources.LogMessages.CV_mm, "36")))
                lst.Add(New KeyValuePair(Of Integer, String)(7, String.Format(My.Resources.LogMessages.CV_mm, "38")))
            Case ConfigType.OngoingThrottleStroke
                ' Raw 23 down to 0 map to 29.5 up to 64.0 in steps of 1.5. Example: raw 20 gives
                ' 34.0.
                lst.Add(New KeyValuePair(Of Integer, String)(23, String.Format(My.Resources.LogMessages.CV_mm, "29.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(22, String.Format(My.Resources.LogMessages.CV_mm, "31.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(21, String.Format(My.Resources.LogMessages.CV_mm, "32.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(20, String.Format(My.Resources.LogMessages.CV_mm, "34.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(19, String.Format(My.Resources.LogMessages.CV_mm, "35.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(18, String.Format(My.Resources.LogMessages.CV_mm, "37.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(17, String.Format(My.Resources.LogMessages.CV_mm, "38.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(16, String.Format(My.Resources.LogMessages.CV_mm, "40.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(15, String.Format(My.Resources.LogMessages.CV_mm, "41.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(14, String.Format(My.Resources.LogMessages.CV_mm, "43.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(13, String.Format(My.Resources.LogMessages.CV_mm, "44.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(12, String.Format(My.Resources.LogMessages.CV_mm, "46.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(11, String.Format(My.Resources.LogMessages.CV_mm, "47.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(10, String.Format(My.Resources.LogMessages.CV_mm, "49.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(9, String.Format(My.Resources.LogMessages.CV_mm, "50.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(8, String.Format(My.Resources.LogMessages.CV_mm, "52.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(7, String.Format(My.Resources.LogMessages.CV_mm, "53.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(6, String.Format(My.Resources.LogMessages.CV_mm, "55.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(5, String.Format(My.Resources.LogMessages.CV_mm, "56.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(4, String.Format(My.Resources.LogMessages.CV_mm, "58.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(3, String.Format(My.Resources.LogMessages.CV_mm, "59.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_mm, "61.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_mm, "62.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_mm, "64.0")))
                ' After raw 0, the sequence continues at 32 and counts down to 25 for 65.5 to
                ' 76.0. Raw 24 and anything above 32 have no entry.
                lst.Add(New KeyValuePair(Of Integer, String)(32, String.Format(My.Resources.LogMessages.CV_mm, "65.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(31, String.Format(My.Resources.LogMessages.CV_mm, "67.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(30, String.Format(My.Resources.LogMessages.CV_mm, "68.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(29, String.Format(My.Resources.LogMessages.CV_mm, "70.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(28, String.Format(My.Resources.LogMessages.CV_mm, "71.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(27, String.Format(My.Resources.LogMessages.CV_mm, "73.0")))
                lst.Add(New KeyValuePair(Of Integer, String)(26, String.Format(My.Resources.LogMessages.CV_mm, "74.5")))
                lst.Add(New KeyValuePair(Of Integer, String)(25, String.Format(My.Resources.LogMessages.CV_mm, "76.0")))
            ' Any other item gets an empty list, so its row shows "-".
            Case Else
        End Select

        Return lst
    End Function
    ''' <summary>
    ''' Lookup table for the 5XG layout, keyed by the ConfigType_5XG value directly rather than by a
    ''' cast ordinal.
    ''' </summary>
    Public Shared Function ConfigDataList_5XG(Type As ConfigType_5XG) As List(Of KeyValuePair(Of Integer, String))
        Dim lst As New List(Of KeyValuePair(Of Integer, String))
        Select Case Type
            Case ConfigType_5XG.Ivs
                ' For Ivs, 0 means valid. NeutralSignal and ShiftFeedback below use the opposite
                ' polarity, where 1 means valid.
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Valid))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Invalid))
            Case ConfigType_5XG.NeutralSignal
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Invalid))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Valid))
            Case ConfigType_5XG.ShiftFeedback
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Invalid))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Valid))
            Case ConfigType_5XG.ShiftPose
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Sec, "0")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Sec, "2")))
                lst.Add(New KeyValuePair(Of Integer, String)(2, String.Format(My.Resources.LogMessages.CV_Sec, "4")))
                lst.Add(New KeyValuePair(Of Integer, String)(3, String.Format(My.Resources.LogMessages.CV_Sec, "6")))
            Case ConfigType_5XG.ThrottleReady
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Sec, "0")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Sec, "1")))
            Case ConfigType_5XG.BackingThrottle
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Linear))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Nonlinear))
            Case ConfigType_5XG.OngoingThrottle
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_Linear))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Nonlinear))
            Case ConfigType_5XG.Engine34
                lst.Add(New KeyValuePair(Of Integer, String)(0, My.Resources.LogMessages.CV_LeftRightShift))
                lst.Add(New KeyValuePair(Of Integer, String)(1, My.Resources.LogMessages.CV_Lever))
            Case ConfigType_5XG.BackingStroke
                ' Unlike the KE4 list, 0 here means 100% and 1 means 60%.
                lst.Add(New KeyValuePair(Of Integer, String)(0, String.Format(My.Resources.LogMessages.CV_Percent, "100")))
                lst.Add(New KeyValuePair(Of Integer, String)(1, String.Format(My.Resources.LogMessages.CV_Percent, "60")))
            Case ConfigType_5XG.OngoingVoltOut
                ' Thirty-two voltage pairs keyed 0 to 31, held as literal text rather than
                ' resources.
                lst.Add(New KeyValuePair(Of Integer, String)(0, "Lo:0.20V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(1, "Lo:0.20V / Hi:4.53V"))
                lst.Add(New KeyValuePair(Of Integer, String)(2, "Lo:0.30V / Hi:3.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(3, "Lo:0.30V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(4, "Lo:0.40V / Hi:2.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(5, "Lo:0.40V / Hi:3.00V"))
                lst.Add(New KeyValuePair(Of Integer, String)(6, "Lo:0.40V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(7, "Lo:0.40V / Hi:4.53V"))
                lst.Add(New KeyValuePair(Of Integer, String)(8, "Lo:0.50V / Hi:2.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(9, "Lo:0.50V / Hi:3.00V"))
                lst.Add(New KeyValuePair(Of Integer, String)(10, "Lo:0.50V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(11, "Lo:0.50V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(12, "Lo:0.60V / Hi:4.10V"))
                lst.Add(New KeyValuePair(Of Integer, String)(13, "Lo:0.60V / Hi:4.40V"))
                lst.Add(New KeyValuePair(Of Integer, String)(14, "Lo:0.65V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(15, "Lo:0.65V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(16, "Lo:0.75V / Hi:3.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(17, "Lo:0.75V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(18, "Lo:0.80V / Hi:4.20V"))
                lst.Add(New KeyValuePair(Of Integer, String)(19, "Lo:0.80V / Hi:4.40V"))
                lst.Add(New KeyValuePair(Of Integer, String)(20, "Lo:0.90V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(21, "Lo:0.90V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(22, "Lo:1.05V / Hi:4.35V"))
                lst.Add(New KeyValuePair(Of Integer, String)(23, "Lo:1.05V / Hi:4.50V"))
                lst.Add(New KeyValuePair(Of Integer, String)(24, "Lo:1.07V / Hi:2.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(25, "Lo:1.07V / Hi:2.93V"))
                lst.Add(New KeyValuePair(Of Integer, String)(26, "Lo:1.10V / Hi:2.90V"))
                lst.Add(New KeyValuePair(Of Integer, String)(27, "Lo:1.10V / Hi:2.93V"))
                lst.Add(New KeyValuePair(Of Integer, String)(28, "Lo: 0.90V to 1.20V / Hi:3.88V"))
                lst.Add(New KeyValuePair(Of Integer, String)(29, "Lo: 0.90V to 1.20V / Hi:4.00V"))
                lst.Add(New KeyValuePair(Of Integer, String)(30, "Lo: 1.02V to 1.32V / Hi:3.88V"))
                lst.Add(New KeyValuePair(Of Integer, String)(31, "Lo: 1.02V to 1.32V / Hi:4.00V"))
            Case ConfigType_5XG.OngoingPwmOut
                ' Four duty-cycle pairs keyed 0 to 3.
                lst.Add(New KeyValuePair(Of Integer, String)(0, "Lo:6.0% / Hi:92.0%"))
                lst.Add(New KeyValuePair(Of Integer, String)(1, "Lo:6.0% / Hi:94.0%"))
                lst.Add(New KeyValuePair(Of Integer, String)(2, "Lo:8.0% / Hi:92.0%"))
                lst.Add(New KeyValuePair(Of Integer, String)(3, "Lo:8.0% / Hi:94.0%"))
            Case ConfigType_5XG.OngoingAmpOut
                ' Twenty-six current pairs keyed 0 to 25. Raw 26 to 31 from the five-bit field
                ' show as "-".
                lst.Add(New KeyValuePair(Of Integer, String)(0, "Lo:3.0mA / Hi:19.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(1, "Lo:3.0mA / Hi:19.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(2, "Lo:3.0mA / Hi:20.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(3, "Lo:3.0mA / Hi:20.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(4, "Lo:3.0mA / Hi:21.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(5, "Lo:3.5mA / Hi:19.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(6, "Lo:3.5mA / Hi:19.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(7, "Lo:3.5mA / Hi:20.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(8, "Lo:3.5mA / Hi:20.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(9, "Lo:3.5mA / Hi:21.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(10, "Lo:4.0mA / Hi:19.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(11, "Lo:4.0mA / Hi:19.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(12, "Lo:4.0mA / Hi:20.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(13, "Lo:4.0mA / Hi:20.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(14, "Lo:4.0mA / Hi:21.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(15, "Lo:4.5mA / Hi:19.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(16, "Lo:4.5mA / Hi:19.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(17, "Lo:4.5mA / Hi:20.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(18, "Lo:4.5mA / Hi:20.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(19, "Lo:4.5mA / Hi:21.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(20, "Lo:5.0mA / Hi:5.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(21, "Lo:5.0mA / Hi:19.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(22, "Lo:5.0mA / Hi:19.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(23, "Lo:5.0mA / Hi:20.0mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(24, "Lo:5.0mA / Hi:20.5mA"))
                lst.Add(New KeyValuePair(Of Integer, String)(25, "Lo:5.0mA / Hi:21.0mA"))
            Case Else
        End Select

        Return lst
    End Function
    ''' <summary>
    ''' Returns a new dictionary with one KE4 field replaced, leaving the input untouched. Each case
    ''' clears the field's bits with an inverse mask and ORs in the value shifted to place,
    ''' mirroring the masks in AnalizeConfig.
    ''' </summary>
    Public Shared Function SetConfig(Config As Dictionary(Of Integer, Byte), Type As ConfigType, Value As Integer) As Dictionary(Of Integer, Byte)
        Dim Config_new As New Dictionary(Of Integer, Byte)
        ' Copies by index from 0 to Count - 1, so Config must use contiguous keys starting at 0. A
        ' gap throws KeyNotFoundException.
        For i As Integer = 0 To Config.Count - 1
            Config_new.Add(i, Config(i))
        Next
        Select Case Type
            Case ConfigType.ShiftPose
                ' Shifts bind tighter than And, which binds tighter than Or, so this reads (byte
                ' And &HF9) Or (value << 1). Example: &HFF with Value 2 gives &HF9 Or 4 = &HFD,
                ' which reads back as 2.
                Config_new(0) = Config_new(0) And &HF9 Or CByte(Value) << 1
            Case ConfigType.ShiftDirect
                ' Value is not shifted or masked, so only 0 or 1 keeps the neighbouring ShiftPose
                ' bits intact. CByte throws for values outside 0 to 255.
                Config_new(0) = Config_new(0) And &HFE Or CByte(Value)
            Case ConfigType.ThrottleReady
                ' A Byte shift keeps eight bits, so anything Value carries above bit 0 is dropped
                ' here. Value 1 becomes &H80, and Value 2 becomes 0.
                Config_new(1) = Config_new(1) And &H7F Or CByte(Value) << 7
            Case ConfigType.BackingThrottle
                Config_new(1) = Config_new(1) And &HBF Or CByte(Value) << 6
            Case ConfigType.OngoingThrottle
                Config_new(1) = Config_new(1) And &HDF Or CByte(Value) << 5
            Case ConfigType.ThrottleDirect
                Config_new(1) = Config_new(1) And &HEF Or CByte(Value) << 4
            Case ConfigType.Engine34
                Config_new(1) = Config_new(1) And &HF7 Or CByte(Value) << 3
            Case ConfigType.BackingStroke
                ' Value must be 0 to 3 to stay inside bits 0 and 1.
                Config_new(1) = Config_new(1) And &HFC Or CByte(Value)
            Case ConfigType.BackingShift
                ' Here the shift runs on the Integer before CByte. Value 5 gives &H50, and any
                ' Value above 15 overflows CByte and throws.
                Config_new(2) = Config_new(2) And &HF Or CByte(Value << 4)
            Case ConfigType.OngoingShift
                Config_new(2) = Config_new(2) And &HF0 Or CByte(Value)
            Case ConfigType.OngoingThrottleStroke
                ' The whole byte is replaced. Value must be 0 to 255 to convert into a Byte.
                Config_new(3) = Value
            ' Unknown items return an unchanged copy.
            Case Else

        End Select
        Return Config_new
    End Function
    ''' <summary>
    ''' Writes a 5XG field. Unlike AnalizeConfig_5XG, this method takes ConfigType_5XG directly, so
    ''' the case labels name the real field, at the same bit positions the reader uses.
    ''' </summary>
    Public Shared Function SetConfig_5XG(Config As Dictionary(Of Integer, Byte), Type As ConfigType_5XG, Value As Integer) As Dictionary(Of Integer, Byte)
        Dim Config_new As New Dictionary(Of Integer, Byte)
        For i As Integer = 0 To Config.Count - 1
            Config_new.Add(i, Config(i))
        Next
        Select Case Type
            Case ConfigType_5XG.Ivs
                ' Ivs, NeutralSignal and ShiftFeedback occupy bits 7, 6 and 5 of byte 0. Byte
                ' shifts drop any Value bits above bit 0.
                Config_new(0) = Config_new(0) And &H7F Or CByte(Value) << 7
            Case ConfigType_5XG.NeutralSignal
                Config_new(0) = Config_new(0) And &HBF Or CByte(Value) << 6
            Case ConfigType_5XG.ShiftFeedback
                Config_new(0) = Config_new(0) And &HDF Or CByte(Value) << 5
            Case ConfigType_5XG.ShiftPose
                Config_new(0) = Config_new(0) And &HF9 Or CByte(Value) << 1
            Case ConfigType_5XG.ThrottleReady
                Config_new(1) = Config_new(1) And &H7F Or CByte(Value) << 7
            Case ConfigType_5XG.BackingThrottle
                Config_new(1) = Config_new(1) And &HBF Or CByte(Value) << 6
            Case ConfigType_5XG.OngoingThrottle
                Config_new(1) = Config_new(1) And &HDF Or CByte(Value) << 5
            Case ConfigType_5XG.Engine34
                Config_new(1) = Config_new(1) And &HF7 Or CByte(Value) << 3
            Case ConfigType_5XG.BackingStroke
                Config_new(1) = Config_new(1) And &HFC Or CByte(Value)
            Case ConfigType_5XG.OngoingVoltOut
                ' Keeps bits 6 and 7 of byte 2 and writes Value unshifted into the low six bits.
                ' Value must be 0 to 63 to avoid touching bits 6 and 7.
                Config_new(2) = Config_new(2) And &HC0 Or CByte(Value)
            Case ConfigType_5XG.OngoingPwmOut
                ' Keeps the low five bits of byte 3 and places Value in bits 5 to 7. Example:
                ' Value 3 gives 3 << 5 = &H60.
                Config_new(3) = Config_new(3) And &H1F Or CByte(Value) << 5
            Case ConfigType_5XG.OngoingAmpOut
                ' Writes the low five bits of byte 3 beside the PwmOut bits. Value must be 0 to
                ' 31.
                Config_new(3) = Config_new(3) And &HE0 Or CByte(Value)
            Case Else

        End Select
        Return Config_new
    End Function
    ''' <summary>
    ''' Maps each code through the table loaded from ErrorCode.txt. The result keeps input order and
    ''' duplicates, and codes without an entry pass through unchanged.
    ''' </summary>
    Public Function ConvertErrorCode(KeyCodes As List(Of String)) As List(Of String)
        If IsNothing(_ErrorCodes) Or _ErrorCodes.Count = 0 Then
            ' When no table entries were loaded, the caller's own list object is returned, not a
            ' copy.
            Return KeyCodes
        End If

        Dim res As New List(Of String)
        For Each k In KeyCodes
            ' Lookup is an exact, case-sensitive string match, the default comparer of the
            ' Dictionary built in ReadErrorCodes.
            If _ErrorCodes.ContainsKey(k) Then
                res.Add(_ErrorCodes(k))
            Else
                res.Add(k)
            End If
        Next

        Return res
    End Function

#Region "インスタンス"
    ''' <summary>
    ''' Maps a code to its display text. It is filled once in the constructor and never modified
    ''' afterwards.
    ''' </summary>
    Private _ErrorCodes As Dictionary(Of String, String)

    ''' <summary>
    ''' Created when the type is first used, which reads ErrorCode.txt at that point.
    ''' </summary>
    Private Shared _Instance As New LogTools

    ''' <summary>
    ''' The constructor is private, so Instance is the only way to obtain a LogTools. Edits to the
    ''' file after this point are not picked up.
    ''' </summary>
    Private Sub New()
        _ErrorCodes = ReadErrorCodes()
    End Sub

    ''' <summary>
    ''' Recreates the instance only if the shared field is Nothing. Otherwise it returns the one
    ''' built at type initialization.
    ''' </summary>
    Public Shared ReadOnly Property Instance As LogTools
        Get
            If _Instance Is Nothing Then : _Instance = New LogTools : End If

            Return _Instance
        End Get
    End Property

#End Region

#Region "エラーコードの読み込み"
    ''' <summary>
    ''' Loads code/text pairs from ErrorCode.txt in the application directory, decoded as UTF-8, one
    ''' pair per line.
    ''' </summary>
    Private Shared Function ReadErrorCodes() As Dictionary(Of String, String)
        Dim res As New Dictionary(Of String, String)

        ' A missing file yields an empty table, so ConvertErrorCode returns codes unchanged.
        If Not IO.File.Exists(My.Application.Info.DirectoryPath & "\ErrorCode.txt") Then : Return res : End If

        Dim s As String = String.Empty
        Try
            Using r As New IO.StreamReader(My.Application.Info.DirectoryPath & "\ErrorCode.txt", System.Text.Encoding.UTF8)
                s = r.ReadLine
                While Not IsNothing(s)
                    ' Only lines with exactly one tab, giving two fields, are used. Blank lines,
                    ' lines without a tab and lines with extra tabs are skipped.
                    Dim vals = s.Split(vbTab)
                    If vals.Count = 2 Then
                        ' Indexer assignment, so a repeated code keeps the text from its last line
                        ' instead of throwing.
                        res(vals(0)) = vals(1)
                    End If
                    s = r.ReadLine
                End While
            End Using

        Catch ex As Exception
            ' Read errors are logged and swallowed. The pairs read before the failure are still
            ' returned.
            DrabeBex.ModuleCommon.LogEntry(DrabeBex.ModuleCommon.Level.ERR, ex.Message, "ErrorCodeRead")
        End Try

        Return res
    End Function
#End Region

End Class
End Namespace
