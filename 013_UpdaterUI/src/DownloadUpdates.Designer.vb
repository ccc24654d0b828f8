<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DownloadUpdates
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.grpBoxDownloadStatus = New System.Windows.Forms.GroupBox()
        Me.txtDownloadStatus = New System.Windows.Forms.TextBox()
        Me.prgBarDownloadStatus = New System.Windows.Forms.ProgressBar()
        Me.lblDownloadStatus = New System.Windows.Forms.Label()
        Me.grpBoxDownloadStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpBoxDownloadStatus
        '
        Me.grpBoxDownloadStatus.Controls.Add(Me.txtDownloadStatus)
        Me.grpBoxDownloadStatus.Controls.Add(Me.prgBarDownloadStatus)
        Me.grpBoxDownloadStatus.Controls.Add(Me.lblDownloadStatus)
        Me.grpBoxDownloadStatus.Location = New System.Drawing.Point(6, 3)
        Me.grpBoxDownloadStatus.Name = "grpBoxDownloadStatus"
        Me.grpBoxDownloadStatus.Size = New System.Drawing.Size(391, 494)
        Me.grpBoxDownloadStatus.TabIndex = 2
        Me.grpBoxDownloadStatus.TabStop = False
        Me.grpBoxDownloadStatus.Text = "Update Status"
        '
        'txtDownloadStatus
        '
        Me.txtDownloadStatus.Location = New System.Drawing.Point(6, 91)
        Me.txtDownloadStatus.Multiline = True
        Me.txtDownloadStatus.Name = "txtDownloadStatus"
        Me.txtDownloadStatus.ReadOnly = True
        Me.txtDownloadStatus.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDownloadStatus.Size = New System.Drawing.Size(379, 397)
        Me.txtDownloadStatus.TabIndex = 4
        '
        'prgBarDownloadStatus
        '
        Me.prgBarDownloadStatus.Location = New System.Drawing.Point(6, 53)
        Me.prgBarDownloadStatus.Name = "prgBarDownloadStatus"
        Me.prgBarDownloadStatus.Size = New System.Drawing.Size(379, 27)
        Me.prgBarDownloadStatus.TabIndex = 3
        '
        'lblDownloadStatus
        '
        Me.lblDownloadStatus.AutoSize = True
        Me.lblDownloadStatus.Location = New System.Drawing.Point(6, 16)
        Me.lblDownloadStatus.Name = "lblDownloadStatus"
        Me.lblDownloadStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblDownloadStatus.TabIndex = 2
        '
        'DownloadUpdates
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpBoxDownloadStatus)
        Me.Name = "DownloadUpdates"
        Me.Size = New System.Drawing.Size(400, 500)
        Me.grpBoxDownloadStatus.ResumeLayout(False)
        Me.grpBoxDownloadStatus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpBoxDownloadStatus As System.Windows.Forms.GroupBox
    Friend WithEvents prgBarDownloadStatus As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDownloadStatus As System.Windows.Forms.Label
    Friend WithEvents txtDownloadStatus As System.Windows.Forms.TextBox

End Class
