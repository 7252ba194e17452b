Namespace DrabeBex
''' <summary>
''' Records of the log jobs: every record frame read, as a FailRecord, in the order read.
''' </summary>
Public Class LogRecords
    Inherits List(Of FailRecord)
    Implements ICommand

    Private _SystemCode As Integer
    Private _IsNew As Boolean = True

    Public ReadOnly Property IsNew As Boolean Implements ICommand.IsNew
        Get
            Return _IsNew
        End Get
    End Property

    Public Property SystemCode As Integer Implements ICommand.SystemCode
        Get
            Return _SystemCode
        End Get
        Set(value As Integer)
            _SystemCode = value
            _IsNew = False
        End Set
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
