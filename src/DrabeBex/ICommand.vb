Namespace DrabeBex
''' <summary>
''' What CollectControl fills during a job: it hands the unit's system code to a new record, checks
''' it against an existing one, asks for the request's data and adds each reply frame.
''' </summary>
Public Interface ICommand
    ''' <summary>
    ''' True until the unit's system code has been taken.
    ''' </summary>
    ReadOnly Property IsNew As Boolean
    Property SystemCode As Integer
    ''' <summary>
    ''' Takes one whole reply frame, checksum included, of the given length.
    ''' </summary>
    Sub Add(frame As Byte(), length As Integer)
    ''' <summary>
    ''' Writes the request's data into buffer at offset and returns its length.
    ''' </summary>
    Function CommandData(buffer As Byte(), offset As Integer) As Integer
End Interface
End Namespace
