<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.btnUpdateLabs = New System.Windows.Forms.Button
        Me.txtSqlCeDB = New System.Windows.Forms.TextBox
        Me.btnOpenSqlCEDB = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnUpdateLabs
        '
        Me.btnUpdateLabs.Location = New System.Drawing.Point(435, 225)
        Me.btnUpdateLabs.Name = "btnUpdateLabs"
        Me.btnUpdateLabs.Size = New System.Drawing.Size(90, 29)
        Me.btnUpdateLabs.TabIndex = 0
        Me.btnUpdateLabs.Text = "Update Labs"
        Me.btnUpdateLabs.UseVisualStyleBackColor = True
        '
        'txtSqlCeDB
        '
        Me.txtSqlCeDB.Location = New System.Drawing.Point(125, 163)
        Me.txtSqlCeDB.Name = "txtSqlCeDB"
        Me.txtSqlCeDB.Size = New System.Drawing.Size(301, 20)
        Me.txtSqlCeDB.TabIndex = 1
        '
        'btnOpenSqlCEDB
        '
        Me.btnOpenSqlCEDB.Location = New System.Drawing.Point(435, 160)
        Me.btnOpenSqlCEDB.Name = "btnOpenSqlCEDB"
        Me.btnOpenSqlCEDB.Size = New System.Drawing.Size(90, 23)
        Me.btnOpenSqlCEDB.TabIndex = 2
        Me.btnOpenSqlCEDB.Text = "SqlCeDb"
        Me.btnOpenSqlCEDB.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(559, 266)
        Me.Controls.Add(Me.btnOpenSqlCEDB)
        Me.Controls.Add(Me.txtSqlCeDB)
        Me.Controls.Add(Me.btnUpdateLabs)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnUpdateLabs As System.Windows.Forms.Button
    Friend WithEvents txtSqlCeDB As System.Windows.Forms.TextBox
    Friend WithEvents btnOpenSqlCEDB As System.Windows.Forms.Button

End Class
