Namespace DrabeBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DialogExec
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DialogExec))
        Me.LabelMessage = New System.Windows.Forms.Label()
        Me.LabelResult = New System.Windows.Forms.Label()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LabelMessage
        '
        resources.ApplyResources(Me.LabelMessage, "LabelMessage")
        Me.LabelMessage.Name = "LabelMessage"
        '
        'LabelResult
        '
        resources.ApplyResources(Me.LabelResult, "LabelResult")
        Me.LabelResult.Name = "LabelResult"
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Enabled = False
        Me.ButtonClose.Name = "ButtonClose"
        '
        'DialogExec
        '
        resources.ApplyResources(Me, "$this")
        Me.ControlBox = False
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.LabelResult)
        Me.Controls.Add(Me.LabelMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogExec"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelMessage As Label
    Friend WithEvents LabelResult As Label
    Friend WithEvents ButtonClose As Button
End Class
End Namespace
