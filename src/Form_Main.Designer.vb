<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Main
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_Main))
        Me.AiCtrl = New Automation.BDaq.BufferedAiCtrl(Me.components)
        Me.DiCtrl = New Automation.BDaq.InstantDiCtrl(Me.components)
        Me.DoCtrl = New Automation.BDaq.InstantDoCtrl(Me.components)
        Me.Process1 = New System.Diagnostics.Process()
        Me.Lb_Data = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'AiCtrl
        '
        Me.AiCtrl._StateStream = CType(resources.GetObject("AiCtrl._StateStream"), Automation.BDaq.DeviceStateStreamer)
        '
        'DiCtrl
        '
        Me.DiCtrl._StateStream = CType(resources.GetObject("DiCtrl._StateStream"), Automation.BDaq.DeviceStateStreamer)
        '
        'DoCtrl
        '
        Me.DoCtrl._StateStream = CType(resources.GetObject("DoCtrl._StateStream"), Automation.BDaq.DeviceStateStreamer)
        '
        'Process1
        '
        Me.Process1.StartInfo.Domain = ""
        Me.Process1.StartInfo.LoadUserProfile = False
        Me.Process1.StartInfo.Password = Nothing
        Me.Process1.StartInfo.StandardErrorEncoding = Nothing
        Me.Process1.StartInfo.StandardOutputEncoding = Nothing
        Me.Process1.StartInfo.UserName = ""
        Me.Process1.SynchronizingObject = Me
        '
        'Lb_Data
        '
        Me.Lb_Data.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lb_Data.Font = New System.Drawing.Font("宋体", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Lb_Data.Location = New System.Drawing.Point(79, 56)
        Me.Lb_Data.Name = "Lb_Data"
        Me.Lb_Data.Size = New System.Drawing.Size(275, 68)
        Me.Lb_Data.TabIndex = 0
        Me.Lb_Data.Text = "0"
        Me.Lb_Data.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Form_Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ClientSize = New System.Drawing.Size(462, 187)
        Me.Controls.Add(Me.Lb_Data)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Main"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "扭力检测系统"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents AiCtrl As Automation.BDaq.BufferedAiCtrl
    Private WithEvents DiCtrl As Automation.BDaq.InstantDiCtrl
    Private WithEvents DoCtrl As Automation.BDaq.InstantDoCtrl
    Friend WithEvents Process1 As System.Diagnostics.Process
    Public WithEvents Lb_Data As System.Windows.Forms.Label

End Class
