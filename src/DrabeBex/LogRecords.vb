Namespace DrabeBex
''' <summary>
''' Records of the log jobs: every record frame read, as a FailRecord, in the order read.
''' </summary>
Public Class LogRecords
    Inherits List(Of FailRecord)
    Implements ICommand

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
    ''' A frame that FailRecord cannot decode is left out.
    ''' </summary>
    Public Overloads Sub Add(frame As Byte(), length As Integer) Implements ICommand.Add
        Dim record As FailRecord = FailRecord.Create(frame, length)
        If Not IsNothing(record) Then Add(record)
    End Sub

    ''' <summary>
    ''' Log requests carry no data of the record's.
    ''' </summary>
    Public Function CommandData(buffer As Byte(), offset As Integer) As Integer Implements ICommand.CommandData
        Return 0
    End Function
End Class
End Namespace
