Namespace DrabeBex
''' <summary>
''' A record of an RC channel (CH data), whose history header is &amp;H20 bytes long. Its errors
''' are read as an ACT unit's are.
''' </summary>
Public Class FailRecordRC
    Inherits FailRecordACT

    Public Sub New()
        Me.REC_OFFSET = &H20
    End Sub
End Class
End Namespace
