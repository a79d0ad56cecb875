<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.rtxt文本 = New System.Windows.Forms.RichTextBox
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.clearToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.exitToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.showToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.exitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.tmr = New System.Windows.Forms.Timer(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'rtxt文本
        '
        Me.rtxt文本.ContextMenuStrip = Me.ContextMenuStrip2
        Me.rtxt文本.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtxt文本.Location = New System.Drawing.Point(0, 0)
        Me.rtxt文本.Multiline = False
        Me.rtxt文本.Name = "rtxt文本"
        Me.rtxt文本.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.rtxt文本.Size = New System.Drawing.Size(177, 23)
        Me.rtxt文本.TabIndex = 0
        Me.rtxt文本.Text = "作者：张三(QQ:12345678)"
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.ImeMode = System.Windows.Forms.ImeMode.HangulFull
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.clearToolStripMenuItem2, Me.exitToolStripMenuItem2})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(153, 70)
        '
        'clearToolStripMenuItem2
        '
        Me.clearToolStripMenuItem2.Name = "clearToolStripMenuItem2"
        Me.clearToolStripMenuItem2.Size = New System.Drawing.Size(152, 22)
        Me.clearToolStripMenuItem2.Text = "清空"
        '
        'exitToolStripMenuItem2
        '
        Me.exitToolStripMenuItem2.Name = "exitToolStripMenuItem2"
        Me.exitToolStripMenuItem2.Size = New System.Drawing.Size(152, 22)
        Me.exitToolStripMenuItem2.Text = "退出"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImeMode = System.Windows.Forms.ImeMode.HangulFull
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.showToolStripMenuItem1, Me.exitToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(95, 48)
        '
        'showToolStripMenuItem1
        '
        Me.showToolStripMenuItem1.Name = "showToolStripMenuItem1"
        Me.showToolStripMenuItem1.Size = New System.Drawing.Size(94, 22)
        Me.showToolStripMenuItem1.Text = "显示"
        '
        'exitToolStripMenuItem1
        '
        Me.exitToolStripMenuItem1.Name = "exitToolStripMenuItem1"
        Me.exitToolStripMenuItem1.Size = New System.Drawing.Size(94, 22)
        Me.exitToolStripMenuItem1.Text = "退出"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "ttkxs"
        Me.NotifyIcon1.Visible = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(177, 23)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.rtxt文本)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.HangulFull
        Me.KeyPreview = True
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rtxt文本 As System.Windows.Forms.RichTextBox
    Friend WithEvents tmr As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents showToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents exitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents exitToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clearToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
End Class
