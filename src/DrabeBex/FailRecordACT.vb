Namespace DrabeBex
''' <summary>
''' A record of an ACT unit (CU data). Bytes 0 to 3 of each snapshot hold an error number each, 0
''' for none.
''' </summary>
Public Class FailRecordACT
    Inherits FailRecord

    ''' <summary>
    ''' Errors are taken only from snapshots that the base Analize found in use, as two hexadecimal
    ''' digits.
    ''' </summary>
    Public Overrides Function Analize() As Boolean
        If Not MyBase.Analize() Then Return False
        For i As Integer = 0 To 3
            If Me.CurrentFlag AndAlso Me.CurrentData(i) <> 0 Then Me.CurrentErrors.Add(Me.CurrentData(i).ToString("X2"))
            If Me.PreHarfFlag AndAlso Me.PrevHarfData(i) <> 0 Then Me.PreHarfErrors.Add(Me.PrevHarfData(i).ToString("X2"))
            If Me.PreOneFlag AndAlso Me.PrevOneData(i) <> 0 Then Me.PreOneErrors.Add(Me.PrevOneData(i).ToString("X2"))
        Next
        Return True
    End Function
End Class
End Namespace
