Namespace DrabeBex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLog))
        Me.ComboChannel = New System.Windows.Forms.ComboBox()
        Me.ButtonRead = New System.Windows.Forms.Button()
        Me.ButtonReturned = New System.Windows.Forms.Button()
        Me.ButtonClear = New System.Windows.Forms.Button()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ProgressLog = New System.Windows.Forms.ProgressBar()
        Me.ViewLog = New System.Windows.Forms.DataGridView()
        Me.ViewDetail = New System.Windows.Forms.DataGridView()
        Me.ColumnNode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnUsage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnOperation = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnError = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.ViewLog, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboChannel
        '
        resources.ApplyResources(Me.ComboChannel, "ComboChannel")
        Me.ComboChannel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboChannel.Name = "ComboChannel"
        '
        'ButtonRead
        '
        resources.ApplyResources(Me.ButtonRead, "ButtonRead")
        Me.ButtonRead.Name = "ButtonRead"
        '
        'ButtonReturned
        '
        resources.ApplyResources(Me.ButtonReturned, "ButtonReturned")
        Me.ButtonReturned.Name = "ButtonReturned"
        '
        'ButtonClear
        '
        resources.ApplyResources(Me.ButtonClear, "ButtonClear")
        Me.ButtonClear.Name = "ButtonClear"
        '
        'ButtonSave
        '
        resources.ApplyResources(Me.ButtonSave, "ButtonSave")
        Me.ButtonSave.Name = "ButtonSave"
        '
        'ButtonClose
        '
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.Name = "ButtonClose"
        '
        'ProgressLog
        '
        resources.ApplyResources(Me.ProgressLog, "ProgressLog")
        Me.ProgressLog.Name = "ProgressLog"
        '
        'ViewLog
        '
        resources.ApplyResources(Me.ViewLog, "ViewLog")
        Me.ViewLog.AllowUserToAddRows = False
        Me.ViewLog.AllowUserToDeleteRows = False
        Me.ViewLog.ReadOnly = True
        Me.ViewLog.RowHeadersVisible = False
        Me.ViewLog.MultiSelect = False
        Me.ViewLog.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ViewLog.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ViewLog.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnNode, Me.ColumnUsage, Me.ColumnOperation, Me.ColumnError})
        Me.ViewLog.Name = "ViewLog"
        '
        'ViewDetail
        '
        resources.ApplyResources(Me.ViewDetail, "ViewDetail")
        Me.ViewDetail.AllowUserToAddRows = False
        Me.ViewDetail.AllowUserToDeleteRows = False
        Me.ViewDetail.ReadOnly = True
        Me.ViewDetail.RowHeadersVisible = False
        Me.ViewDetail.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ViewDetail.Name = "ViewDetail"
        '
        'ColumnNode
        '
        resources.ApplyResources(Me.ColumnNode, "ColumnNode")
        Me.ColumnNode.Name = "ColumnNode"
        '
        'ColumnUsage
        '
        resources.ApplyResources(Me.ColumnUsage, "ColumnUsage")
        Me.ColumnUsage.Name = "ColumnUsage"
        '
        'ColumnOperation
        '
        resources.ApplyResources(Me.ColumnOperation, "ColumnOperation")
        Me.ColumnOperation.Name = "ColumnOperation"
        '
        'ColumnError
        '
        resources.ApplyResources(Me.ColumnError, "ColumnError")
        Me.ColumnError.Name = "ColumnError"
        '
        'FormLog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ViewDetail)
        Me.Controls.Add(Me.ViewLog)
        Me.Controls.Add(Me.ProgressLog)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.ButtonClear)
        Me.Controls.Add(Me.ButtonReturned)
        Me.Controls.Add(Me.ButtonRead)
        Me.Controls.Add(Me.ComboChannel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormLog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.ViewLog, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ComboChannel As ComboBox
    Friend WithEvents ButtonRead As Button
    Friend WithEvents ButtonReturned As Button
    Friend WithEvents ButtonClear As Button
    Friend WithEvents ButtonSave As Button
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ProgressLog As ProgressBar
    Friend WithEvents ViewLog As DataGridView
    Friend WithEvents ViewDetail As DataGridView
    Friend WithEvents ColumnNode As DataGridViewTextBoxColumn
    Friend WithEvents ColumnUsage As DataGridViewTextBoxColumn
    Friend WithEvents ColumnOperation As DataGridViewTextBoxColumn
    Friend WithEvents ColumnError As DataGridViewTextBoxColumn
End Class
End Namespace
