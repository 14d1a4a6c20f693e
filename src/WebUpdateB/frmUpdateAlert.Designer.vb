Namespace WebUpdateB
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateAlert
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents chkNoAlert As System.Windows.Forms.CheckBox
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnLater As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMessage = New System.Windows.Forms.Label
        Me.chkNoAlert = New System.Windows.Forms.CheckBox
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.btnLater = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(16, 16)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(320, 36)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Webアップデートで更新できるファイルがあります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "今すぐアップデートしますか？"
        '
        'chkNoAlert
        '
        Me.chkNoAlert.Location = New System.Drawing.Point(16, 60)
        Me.chkNoAlert.Name = "chkNoAlert"
        Me.chkNoAlert.Size = New System.Drawing.Size(200, 20)
        Me.chkNoAlert.TabIndex = 3
        Me.chkNoAlert.Text = "今後、このお知らせを表示しない"
        '
        'btnUpdate
        '
        Me.btnUpdate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUpdate.Location = New System.Drawing.Point(186, 88)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(70, 32)
        Me.btnUpdate.TabIndex = 1
        Me.btnUpdate.Text = "アップデート"
        '
        'btnLater
        '
        Me.btnLater.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLater.Location = New System.Drawing.Point(266, 88)
        Me.btnLater.Name = "btnLater"
        Me.btnLater.Size = New System.Drawing.Size(70, 32)
        Me.btnLater.TabIndex = 2
        Me.btnLater.Text = "後で"
        '
        'frmUpdateAlert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(352, 132)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.chkNoAlert)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnLater)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdateAlert"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Webアップデートのお知らせ"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
