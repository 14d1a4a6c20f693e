Namespace WebUpdateB
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWebUpdate
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnStop As System.Windows.Forms.Button
    Friend WithEvents btnDownLoad As System.Windows.Forms.Button
    Friend WithEvents dgWebUpdate As System.Windows.Forms.DataGrid
    Friend WithEvents txtDummy As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnHistory As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents PanelCtrl As System.Windows.Forms.Panel
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWebUpdate))
        Me.PanelCtrl = New System.Windows.Forms.Panel
        Me.btnHistory = New System.Windows.Forms.Button
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.btnDownLoad = New System.Windows.Forms.Button
        Me.btnStop = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtDummy = New System.Windows.Forms.TextBox
        Me.dgWebUpdate = New System.Windows.Forms.DataGrid
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.lblMessage = New System.Windows.Forms.Label
        Me.PanelCtrl.SuspendLayout()
        CType(Me.dgWebUpdate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelCtrl
        '
        Me.PanelCtrl.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanelCtrl.Controls.Add(Me.btnHistory)
        Me.PanelCtrl.Controls.Add(Me.ProgressBar1)
        Me.PanelCtrl.Controls.Add(Me.btnDownLoad)
        Me.PanelCtrl.Controls.Add(Me.btnStop)
        Me.PanelCtrl.Controls.Add(Me.btnClose)
        Me.PanelCtrl.Controls.Add(Me.txtDummy)
        Me.PanelCtrl.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelCtrl.Location = New System.Drawing.Point(0, 342)
        Me.PanelCtrl.Name = "PanelCtrl"
        Me.PanelCtrl.Size = New System.Drawing.Size(592, 36)
        Me.PanelCtrl.TabIndex = 0
        '
        'btnHistory
        '
        Me.btnHistory.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnHistory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHistory.Location = New System.Drawing.Point(308, 0)
        Me.btnHistory.Name = "btnHistory"
        Me.btnHistory.Size = New System.Drawing.Size(70, 32)
        Me.btnHistory.TabIndex = 4
        Me.btnHistory.Text = "履歴"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(16, 9)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(272, 16)
        Me.ProgressBar1.TabIndex = 3
        '
        'btnDownLoad
        '
        Me.btnDownLoad.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDownLoad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDownLoad.Location = New System.Drawing.Point(378, 0)
        Me.btnDownLoad.Name = "btnDownLoad"
        Me.btnDownLoad.Size = New System.Drawing.Size(70, 32)
        Me.btnDownLoad.TabIndex = 2
        Me.btnDownLoad.Text = "ダウンロード"
        '
        'btnStop
        '
        Me.btnStop.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnStop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnStop.Location = New System.Drawing.Point(448, 0)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(70, 32)
        Me.btnStop.TabIndex = 1
        Me.btnStop.Text = "中止"
        '
        'btnClose
        '
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(518, 0)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(70, 32)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        '
        'txtDummy
        '
        Me.txtDummy.Dock = System.Windows.Forms.DockStyle.Left
        Me.txtDummy.Location = New System.Drawing.Point(0, 0)
        Me.txtDummy.Name = "txtDummy"
        Me.txtDummy.Size = New System.Drawing.Size(0, 19)
        Me.txtDummy.TabIndex = 2
        Me.txtDummy.Text = "TextBox1"
        '
        'dgWebUpdate
        '
        Me.dgWebUpdate.DataMember = ""
        Me.dgWebUpdate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgWebUpdate.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgWebUpdate.Location = New System.Drawing.Point(0, 0)
        Me.dgWebUpdate.Name = "dgWebUpdate"
        Me.dgWebUpdate.ReadOnly = True
        Me.dgWebUpdate.Size = New System.Drawing.Size(592, 342)
        Me.dgWebUpdate.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMessage.Location = New System.Drawing.Point(16, 24)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(352, 32)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.Text = "" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "アップデートの実行中です。しばらくお待ちください。"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblMessage.Visible = False
        '
        'frmWebUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 378)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.dgWebUpdate)
        Me.Controls.Add(Me.PanelCtrl)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWebUpdate"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Xam2010 Webアップデート"
        Me.PanelCtrl.ResumeLayout(False)
        Me.PanelCtrl.PerformLayout()
        CType(Me.dgWebUpdate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
