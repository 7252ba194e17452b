Namespace DrabeBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogSerialCode
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogSerialCode))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextSerial = New System.Windows.Forms.TextBox()
        Me.LabelResult = New System.Windows.Forms.Label()
        Me.ButtonWrite = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'TextSerial
        '
        resources.ApplyResources(Me.TextSerial, "TextSerial")
        Me.TextSerial.MaxLength = 16
        Me.TextSerial.Name = "TextSerial"
        '
        'LabelResult
        '
        resources.ApplyResources(Me.LabelResult, "LabelResult")
        Me.LabelResult.Name = "LabelResult"
        '
        'ButtonWrite
        '
        resources.ApplyResources(Me.ButtonWrite, "ButtonWrite")
        Me.ButtonWrite.Name = "ButtonWrite"
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        '
        'DialogSerialCode
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonWrite)
        Me.Controls.Add(Me.LabelResult)
        Me.Controls.Add(Me.TextSerial)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogSerialCode"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents TextSerial As TextBox
    Friend WithEvents LabelResult As Label
    Friend WithEvents ButtonWrite As Button
    Friend WithEvents ButtonClose As Button
End Class
End Namespace
