<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmInstaller
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInstaller))
        Me.btnInstall = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtServerAddress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtServerPort = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtResUrl = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtWebUrl = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtFeatures = New System.Windows.Forms.TextBox()
        Me.prg = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.chkTLS12 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'btnInstall
        '
        Me.btnInstall.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInstall.Location = New System.Drawing.Point(420, 175)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(75, 23)
        Me.btnInstall.TabIndex = 0
        Me.btnInstall.Text = "Install"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Server Address"
        '
        'txtServerAddress
        '
        Me.txtServerAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerAddress.Location = New System.Drawing.Point(107, 10)
        Me.txtServerAddress.Name = "txtServerAddress"
        Me.txtServerAddress.Size = New System.Drawing.Size(388, 20)
        Me.txtServerAddress.TabIndex = 1
        Me.txtServerAddress.Text = "A:mt01.zennovel.example,B:mt01.zennovel.example"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Server Port"
        '
        'txtServerPort
        '
        Me.txtServerPort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtServerPort.Location = New System.Drawing.Point(107, 36)
        Me.txtServerPort.Name = "txtServerPort"
        Me.txtServerPort.Size = New System.Drawing.Size(388, 20)
        Me.txtServerPort.TabIndex = 2
        Me.txtServerPort.Text = "A:8501,B:8501"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Res URL"
        '
        'txtResUrl
        '
        Me.txtResUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtResUrl.Location = New System.Drawing.Point(107, 62)
        Me.txtResUrl.Name = "txtResUrl"
        Me.txtResUrl.Size = New System.Drawing.Size(388, 20)
        Me.txtResUrl.TabIndex = 3
        Me.txtResUrl.Text = "https://www.zennovel.example/res/"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 13)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "Web URL"
        '
        'txtWebUrl
        '
        Me.txtWebUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtWebUrl.Location = New System.Drawing.Point(107, 88)
        Me.txtWebUrl.Name = "txtWebUrl"
        Me.txtWebUrl.Size = New System.Drawing.Size(388, 20)
        Me.txtWebUrl.TabIndex = 4
        Me.txtWebUrl.Text = "https://www.zennovel.example/stw/"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 117)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Features"
        '
        'txtFeatures
        '
        Me.txtFeatures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFeatures.Location = New System.Drawing.Point(107, 114)
        Me.txtFeatures.Name = "txtFeatures"
        Me.txtFeatures.Size = New System.Drawing.Size(388, 20)
        Me.txtFeatures.TabIndex = 5
        Me.txtFeatures.Text = resources.GetString("txtFeatures.Text")
        '
        'prg
        '
        Me.prg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prg.Location = New System.Drawing.Point(230, 175)
        Me.prg.Name = "prg"
        Me.prg.Size = New System.Drawing.Size(184, 23)
        Me.prg.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.prg.TabIndex = 6
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoEllipsis = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 175)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(212, 23)
        Me.lblStatus.TabIndex = 7
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkTLS12
        '
        Me.chkTLS12.AutoSize = True
        Me.chkTLS12.Location = New System.Drawing.Point(13, 146)
        Me.chkTLS12.Name = "chkTLS12"
        Me.chkTLS12.Size = New System.Drawing.Size(138, 17)
        Me.chkTLS12.TabIndex = 8
        Me.chkTLS12.Text = "Download Over TLS1.2"
        Me.chkTLS12.UseVisualStyleBackColor = True
        '
        'frmInstaller
        '
        Me.AcceptButton = Me.btnInstall
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(507, 210)
        Me.Controls.Add(Me.chkTLS12)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.prg)
        Me.Controls.Add(Me.txtFeatures)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtWebUrl)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtResUrl)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtServerPort)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtServerAddress)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnInstall)
        Me.Name = "frmInstaller"
        Me.Text = "TaldabexNet Apps Standalone Installer"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnInstall As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents txtServerAddress As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents txtServerPort As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtResUrl As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtWebUrl As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtFeatures As TextBox
    Friend WithEvents prg As ProgressBar
    Friend WithEvents lblStatus As Label
    Friend WithEvents chkTLS12 As CheckBox
End Class
