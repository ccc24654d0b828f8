''' <summary>
''' Lets the user pick a SQL CE database file, then on the update button validates that path, opens
''' it with an encrypted connection string and has nsLabUpdater build an update list and download
''' it. The path moves from the file dialog into txtSqlCeDB, which updateLabs reads.
''' </summary>
Public Class Form1

    Private Function getApplicationUpdateManifest() As Byte()

    End Function

    Private Sub updateLabs()

        ' Trimming makes a whitespace-only entry count as empty and be rejected.
        Dim sqlCeDB As String = txtSqlCeDB.Text.Trim
        If String.IsNullOrEmpty(sqlCeDB) Then
            MessageBox.Show("No sql ce database was selected")
            Return
        End If
        If Not System.IO.File.Exists(sqlCeDB) Then
            MessageBox.Show(sqlCeDB & " does not exist.")
            Return
        End If

        ' The validated path is inserted as the datasource.
        Dim sqlCeConn As String = "persist security info=True;datasource=" & sqlCeDB & ";password=<DATABASE_PASSWORD>;enlist=;encryption mode=platform default;encrypt database=True;max buffer size=640;max database size=4000;mode=read write;default lock timeout=30000;default lock escalation=100;flush interval=10;autoshrink threshold=60;temp file directory=;temp file max size=2000;locale identifier=;casesensitive=;"

        
        Dim updater As New nsLabUpdater(sqlCeConn)
        ' CreateUpdateList runs first because its result is what DownloadUpdates receives.
        Dim updates As List(Of List(Of String)) = updater.CreateUpdateList()
        updater.DownloadUpdates(updates)

    End Sub

    Private Sub btnOpenSqlCEDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenSqlCEDB.Click
        Dim form As New OpenFileDialog
        form.Filter = "SQL CE Database (*.sdf)|*.sdf"
        ' Only OK copies the path, so cancelling keeps the previous text.
        If form.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.txtSqlCeDB.Text = form.FileName
        End If

    End Sub

    Private Sub btnUpdateLabs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateLabs.Click
        updateLabs()
    End Sub
End Class
