Namespace My.Resources
    ''' <summary>
    ''' The program's messages and setting texts, from LogMessages.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module LogMessages
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LogMessages", GetType(LogMessages).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property CV_Invalid() As String
            Get
                Return ResourceManager.GetString("CV_Invalid")
            End Get
        End Property

        Friend ReadOnly Property CV_LeftRightShift() As String
            Get
                Return ResourceManager.GetString("CV_LeftRightShift")
            End Get
        End Property

        Friend ReadOnly Property CV_Lever() As String
            Get
                Return ResourceManager.GetString("CV_Lever")
            End Get
        End Property

        Friend ReadOnly Property CV_Linear() As String
            Get
                Return ResourceManager.GetString("CV_Linear")
            End Get
        End Property

        Friend ReadOnly Property CV_Nonlinear() As String
            Get
                Return ResourceManager.GetString("CV_Nonlinear")
            End Get
        End Property

        Friend ReadOnly Property CV_Nonlinear1() As String
            Get
                Return ResourceManager.GetString("CV_Nonlinear1")
            End Get
        End Property

        Friend ReadOnly Property CV_Nonlinear2() As String
            Get
                Return ResourceManager.GetString("CV_Nonlinear2")
            End Get
        End Property

        Friend ReadOnly Property CV_Percent() As String
            Get
                Return ResourceManager.GetString("CV_Percent")
            End Get
        End Property

        Friend ReadOnly Property CV_Sec() As String
            Get
                Return ResourceManager.GetString("CV_Sec")
            End Get
        End Property

        Friend ReadOnly Property CV_Valid() As String
            Get
                Return ResourceManager.GetString("CV_Valid")
            End Get
        End Property

        Friend ReadOnly Property CV_mm() As String
            Get
                Return ResourceManager.GetString("CV_mm")
            End Get
        End Property

        Friend ReadOnly Property C_BackingS() As String
            Get
                Return ResourceManager.GetString("C_BackingS")
            End Get
        End Property

        Friend ReadOnly Property C_BackingSS() As String
            Get
                Return ResourceManager.GetString("C_BackingSS")
            End Get
        End Property

        Friend ReadOnly Property C_BackingT() As String
            Get
                Return ResourceManager.GetString("C_BackingT")
            End Get
        End Property

        Friend ReadOnly Property C_Engine34() As String
            Get
                Return ResourceManager.GetString("C_Engine34")
            End Get
        End Property

        Friend ReadOnly Property C_IVS() As String
            Get
                Return ResourceManager.GetString("C_IVS")
            End Get
        End Property

        Friend ReadOnly Property C_NeutralSignal() As String
            Get
                Return ResourceManager.GetString("C_NeutralSignal")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingAmpOut() As String
            Get
                Return ResourceManager.GetString("C_OngoingAmpOut")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingPwmOut() As String
            Get
                Return ResourceManager.GetString("C_OngoingPwmOut")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingSS() As String
            Get
                Return ResourceManager.GetString("C_OngoingSS")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingT() As String
            Get
                Return ResourceManager.GetString("C_OngoingT")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingTS() As String
            Get
                Return ResourceManager.GetString("C_OngoingTS")
            End Get
        End Property

        Friend ReadOnly Property C_OngoingVoltOut() As String
            Get
                Return ResourceManager.GetString("C_OngoingVoltOut")
            End Get
        End Property

        Friend ReadOnly Property C_ShiftDirect() As String
            Get
                Return ResourceManager.GetString("C_ShiftDirect")
            End Get
        End Property

        Friend ReadOnly Property C_ShiftFeedback() As String
            Get
                Return ResourceManager.GetString("C_ShiftFeedback")
            End Get
        End Property

        Friend ReadOnly Property C_ShiftPose() As String
            Get
                Return ResourceManager.GetString("C_ShiftPose")
            End Get
        End Property

        Friend ReadOnly Property C_TDirect() As String
            Get
                Return ResourceManager.GetString("C_TDirect")
            End Get
        End Property

        Friend ReadOnly Property C_TReady() As String
            Get
                Return ResourceManager.GetString("C_TReady")
            End Get
        End Property

        Friend ReadOnly Property ClearCheck() As String
            Get
                Return ResourceManager.GetString("ClearCheck")
            End Get
        End Property

        Friend ReadOnly Property F_TimeSpan() As String
            Get
                Return ResourceManager.GetString("F_TimeSpan")
            End Get
        End Property

        Friend ReadOnly Property InitCheck() As String
            Get
                Return ResourceManager.GetString("InitCheck")
            End Get
        End Property

        Friend ReadOnly Property InspecCheck() As String
            Get
                Return ResourceManager.GetString("InspecCheck")
            End Get
        End Property

        Friend ReadOnly Property T_All() As String
            Get
                Return ResourceManager.GetString("T_All")
            End Get
        End Property

        Friend ReadOnly Property T_Code() As String
            Get
                Return ResourceManager.GetString("T_Code")
            End Get
        End Property

        Friend ReadOnly Property T_ComError() As String
            Get
                Return ResourceManager.GetString("T_ComError")
            End Get
        End Property

        Friend ReadOnly Property T_Current() As String
            Get
                Return ResourceManager.GetString("T_Current")
            End Get
        End Property

        Friend ReadOnly Property T_Error() As String
            Get
                Return ResourceManager.GetString("T_Error")
            End Get
        End Property

        Friend ReadOnly Property T_FileReadError() As String
            Get
                Return ResourceManager.GetString("T_FileReadError")
            End Get
        End Property

        Friend ReadOnly Property T_FileWriteError() As String
            Get
                Return ResourceManager.GetString("T_FileWriteError")
            End Get
        End Property

        Friend ReadOnly Property T_NG() As String
            Get
                Return ResourceManager.GetString("T_NG")
            End Get
        End Property

        Friend ReadOnly Property T_No() As String
            Get
                Return ResourceManager.GetString("T_No")
            End Get
        End Property

        Friend ReadOnly Property T_OK() As String
            Get
                Return ResourceManager.GetString("T_OK")
            End Get
        End Property

        Friend ReadOnly Property T_PasswordError() As String
            Get
                Return ResourceManager.GetString("T_PasswordError")
            End Get
        End Property

        Friend ReadOnly Property T_PortNG() As String
            Get
                Return ResourceManager.GetString("T_PortNG")
            End Get
        End Property

        Friend ReadOnly Property T_PortStart() As String
            Get
                Return ResourceManager.GetString("T_PortStart")
            End Get
        End Property

        Friend ReadOnly Property T_Processing() As String
            Get
                Return ResourceManager.GetString("T_Processing")
            End Get
        End Property

        Friend ReadOnly Property T_SerialError() As String
            Get
                Return ResourceManager.GetString("T_SerialError")
            End Get
        End Property

        Friend ReadOnly Property T_System() As String
            Get
                Return ResourceManager.GetString("T_System")
            End Get
        End Property

        Friend ReadOnly Property T_Yes() As String
            Get
                Return ResourceManager.GetString("T_Yes")
            End Get
        End Property

        Friend ReadOnly Property UpdateCheck() As String
            Get
                Return ResourceManager.GetString("UpdateCheck")
            End Get
        End Property
    End Module
End Namespace
