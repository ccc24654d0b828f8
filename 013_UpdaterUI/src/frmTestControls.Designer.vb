<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTestControls
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.ProxyControl1 = New UpdaterUI.ProxyControl()
		Me.DownloadUpdates1 = New UpdaterUI.DownloadUpdates()
		Me.ListUpdates1 = New UpdaterUI.ListUpdates()
		Me.CheckingForUpdates1 = New UpdaterUI.CheckingForUpdates()
		Me.btnProxy = New System.Windows.Forms.Button()
		Me.btnDownload = New System.Windows.Forms.Button()
		Me.btnListUpdates = New System.Windows.Forms.Button()
		Me.btnCheckingUpdates = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'ProxyControl1
		'
		Me.ProxyControl1.Location = New System.Drawing.Point(12, 12)
		Me.ProxyControl1.Name = "ProxyControl1"
		Me.ProxyControl1.Size = New System.Drawing.Size(455, 273)
		Me.ProxyControl1.TabIndex = 0
		'
		'DownloadUpdates1
		'
		Me.DownloadUpdates1.ApplicationUpdater = Nothing
		Me.DownloadUpdates1.CommandUpdater = Nothing
		Me.DownloadUpdates1.LabUpdater = Nothing
		Me.DownloadUpdates1.Location = New System.Drawing.Point(527, 12)
		Me.DownloadUpdates1.Name = "DownloadUpdates1"
		Me.DownloadUpdates1.Size = New System.Drawing.Size(390, 436)
		Me.DownloadUpdates1.TabIndex = 1
		'
		'ListUpdates1
		'
		Me.ListUpdates1.ApplicationUpdater = Nothing
		Me.ListUpdates1.CommandUpdater = Nothing
		Me.ListUpdates1.LabUpdater = Nothing
		Me.ListUpdates1.Location = New System.Drawing.Point(12, 343)
		Me.ListUpdates1.Name = "ListUpdates1"
		Me.ListUpdates1.Size = New System.Drawing.Size(322, 403)
		Me.ListUpdates1.TabIndex = 2
		'
		'CheckingForUpdates1
		'
		Me.CheckingForUpdates1.ApplicationUpdater = Nothing
		Me.CheckingForUpdates1.CommandUpdater = Nothing
		Me.CheckingForUpdates1.LabUpdater = Nothing
		Me.CheckingForUpdates1.Location = New System.Drawing.Point(527, 544)
		Me.CheckingForUpdates1.Name = "CheckingForUpdates1"
		Me.CheckingForUpdates1.Size = New System.Drawing.Size(350, 106)
		Me.CheckingForUpdates1.TabIndex = 3
		'
		'btnProxy
		'
		Me.btnProxy.Location = New System.Drawing.Point(347, 292)
		Me.btnProxy.Name = "btnProxy"
		Me.btnProxy.Size = New System.Drawing.Size(75, 23)
		Me.btnProxy.TabIndex = 4
		Me.btnProxy.Text = "show or hide"
		Me.btnProxy.UseVisualStyleBackColor = True
		'
		'btnDownload
		'
		Me.btnDownload.Location = New System.Drawing.Point(829, 464)
		Me.btnDownload.Name = "btnDownload"
		Me.btnDownload.Size = New System.Drawing.Size(75, 23)
		Me.btnDownload.TabIndex = 5
		Me.btnDownload.Text = "show or hide"
		Me.btnDownload.UseVisualStyleBackColor = True
		'
		'btnListUpdates
		'
		Me.btnListUpdates.Location = New System.Drawing.Point(340, 713)
		Me.btnListUpdates.Name = "btnListUpdates"
		Me.btnListUpdates.Size = New System.Drawing.Size(75, 23)
		Me.btnListUpdates.TabIndex = 6
		Me.btnListUpdates.Text = "show or hide"
		Me.btnListUpdates.UseVisualStyleBackColor = True
		'
		'btnCheckingUpdates
		'
		Me.btnCheckingUpdates.Location = New System.Drawing.Point(802, 687)
		Me.btnCheckingUpdates.Name = "btnCheckingUpdates"
		Me.btnCheckingUpdates.Size = New System.Drawing.Size(75, 23)
		Me.btnCheckingUpdates.TabIndex = 7
		Me.btnCheckingUpdates.Text = "show or hide"
		Me.btnCheckingUpdates.UseVisualStyleBackColor = True
		'
		'frmTestControls
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(960, 758)
		Me.Controls.Add(Me.btnCheckingUpdates)
		Me.Controls.Add(Me.btnListUpdates)
		Me.Controls.Add(Me.btnDownload)
		Me.Controls.Add(Me.btnProxy)
		Me.Controls.Add(Me.CheckingForUpdates1)
		Me.Controls.Add(Me.ListUpdates1)
		Me.Controls.Add(Me.DownloadUpdates1)
		Me.Controls.Add(Me.ProxyControl1)
		Me.Name = "frmTestControls"
		Me.Text = "estControls"
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents ProxyControl1 As UpdaterUI.ProxyControl
    Friend WithEvents DownloadUpdates1 As UpdaterUI.DownloadUpdates
    Friend WithEvents ListUpdates1 As UpdaterUI.ListUpdates
    Friend WithEvents CheckingForUpdates1 As UpdaterUI.CheckingForUpdates
	Friend WithEvents btnProxy As System.Windows.Forms.Button
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents btnListUpdates As System.Windows.Forms.Button
    Friend WithEvents btnCheckingUpdates As System.Windows.Forms.Button
End Class
