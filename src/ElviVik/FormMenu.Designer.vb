Namespace ElviVik
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormMenu
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMenu))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.LabelCopy = New System.Windows.Forms.Label()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.ButtonLog = New System.Windows.Forms.Button()
        Me.ButtonInfo = New System.Windows.Forms.Button()
        Me.ButtonDIP = New System.Windows.Forms.Button()
        Me.ButtonPort = New System.Windows.Forms.Button()
        Me.ButtonSerial = New System.Windows.Forms.Button()
        Me.ComboLanguage = New System.Windows.Forms.ComboBox()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'PictureBox4
        '
        resources.ApplyResources(Me.PictureBox4, "PictureBox4")
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = My.Resources.Resources.KE4plus_small
        resources.ApplyResources(Me.PictureBox2, "PictureBox2")
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.TabStop = False
        '
        'LabelCopy
        '
        resources.ApplyResources(Me.LabelCopy, "LabelCopy")
        Me.LabelCopy.Name = "LabelCopy"
        '
        'ButtonClose
        '
        Me.ButtonClose.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonClose.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonClose, "ButtonClose")
        Me.ButtonClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.UseVisualStyleBackColor = False
        '
        'ButtonLog
        '
        Me.ButtonLog.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonLog.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonLog, "ButtonLog")
        Me.ButtonLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonLog.Name = "ButtonLog"
        Me.ButtonLog.Tag = "log"
        Me.ButtonLog.UseVisualStyleBackColor = False
        '
        'ButtonInfo
        '
        Me.ButtonInfo.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonInfo.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonInfo, "ButtonInfo")
        Me.ButtonInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonInfo.Name = "ButtonInfo"
        Me.ButtonInfo.UseVisualStyleBackColor = False
        '
        'ButtonDIP
        '
        Me.ButtonDIP.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonDIP.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonDIP, "ButtonDIP")
        Me.ButtonDIP.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonDIP.Name = "ButtonDIP"
        Me.ButtonDIP.Tag = "dipsw"
        Me.ButtonDIP.UseVisualStyleBackColor = False
        '
        'ButtonPort
        '
        Me.ButtonPort.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonPort.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonPort, "ButtonPort")
        Me.ButtonPort.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonPort.Name = "ButtonPort"
        Me.ButtonPort.Tag = "dipsw"
        Me.ButtonPort.UseVisualStyleBackColor = False
        '
        'ButtonSerial
        '
        Me.ButtonSerial.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonSerial.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.ButtonSerial, "ButtonSerial")
        Me.ButtonSerial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ButtonSerial.Name = "ButtonSerial"
        Me.ButtonSerial.Tag = "serial"
        Me.ButtonSerial.UseVisualStyleBackColor = False
        '
        'ComboLanguage
        '
        Me.ComboLanguage.FormattingEnabled = True
        Me.ComboLanguage.Items.AddRange(New Object() {resources.GetString("ComboLanguage.Items"), resources.GetString("ComboLanguage.Items1"), resources.GetString("ComboLanguage.Items2")})
        resources.ApplyResources(Me.ComboLanguage, "ComboLanguage")
        Me.ComboLanguage.Name = "ComboLanguage"
        '
        'FormMenu
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.ComboLanguage)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.ButtonSerial)
        Me.Controls.Add(Me.ButtonPort)
        Me.Controls.Add(Me.ButtonDIP)
        Me.Controls.Add(Me.ButtonInfo)
        Me.Controls.Add(Me.LabelCopy)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonLog)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FormMenu"
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents LabelCopy As Label
    Friend WithEvents ButtonClose As Button
    Friend WithEvents ButtonLog As Button
    Friend WithEvents ButtonInfo As Button
    Friend WithEvents ButtonDIP As Button
    Friend WithEvents ButtonPort As Button
    Friend WithEvents ButtonSerial As Button
    Friend WithEvents ComboLanguage As ComboBox
End Class
End Namespace
