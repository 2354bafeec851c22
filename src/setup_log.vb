''' <summary>
''' Provides a dialog for choosing a log file path; OK and Cancel close it with the matching
''' DialogResult. The browse button writes the chosen path into TxtLogfileName, and if the file
''' already exists it first asks whether to clear it or append to it.
''' </summary>
Public Class setup_log

    Private Sub btn_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_OK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btn_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub BtnLogfileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLogfileName.Click
        'Browse for log file to write to.
        Dim openFileDlg As New OpenFileDialog()
        openFileDlg.Filter = "Log files (*.log)|*.log|Text files (*.txt)|*.txt|All files (*.*)|*.*"
        openFileDlg.FilterIndex = 1
        openFileDlg.RestoreDirectory = True
        ' Turning this off lets the user type a new file name that does not exist yet.
        openFileDlg.CheckFileExists = False
        If openFileDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If System.IO.File.Exists(openFileDlg.FileName) Then
                Dim Reply As MsgBoxResult
                Dim Msg As String = "Yes to Clear the file before logging." & vbCrLf & _
                                    "No to append to the end of the file." & vbCrLf & _
                                    "Cancel to abort logging."
                ' Button3 (Cancel) is the default button. The DialogResult returned shares its
                ' numeric values with MsgBoxResult, so the comparisons below work.
                Reply = MessageBox.Show(Msg, "File Exists", _
                                MessageBoxButtons.YesNoCancel, _
                                MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button3)
                ' Clearing happens now, when the file is chosen, not when logging starts.
                If Reply = MsgBoxResult.Yes Then
                    Me.TxtLogfileName.Text = openFileDlg.FileName
                    'Delete the old log file (OLD)
                    System.IO.File.Delete(openFileDlg.FileName)
                End If
                ' On Cancel neither branch runs, so TxtLogfileName keeps its previous value.
                If Reply = MsgBoxResult.No Then
                    Me.TxtLogfileName.Text = openFileDlg.FileName
                End If
            Else
                Me.TxtLogfileName.Text = openFileDlg.FileName
            End If
        End If
    End Sub
End Class
