Namespace DrabeBex
''' <summary>
''' A question or an error. The caller sets the text and shows the buttons it needs: Yes_Button
''' closes with DialogResult.Yes, No_Button with DialogResult.No.
''' </summary>
Public Class DialogMessage
End Class
End Namespace
