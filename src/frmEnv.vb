''' <summary>
''' Lets the user pick the two default colours. Both labels show the stored values on load, and
''' clicking either label opens the shared colour dialog. OK copies the label colours into
''' clsEnv.Fields and saves them with serialize, while Cancel closes without changing the fields.
''' </summary>
Public Class frmEnv
    Private Sub frmEnv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The stored value may lack an alpha byte, so the top byte is forced to FF; for
            ' example, 12632256 (C0C0C0) becomes an opaque colour with every channel at C0.
            lblDefaultForeColor.BackColor = System.Drawing.Color.FromArgb(&HFF000000 Or clsEnv.Fields.DefaultForeColor)
            lblDefaultBackColor.BackColor = System.Drawing.Color.FromArgb(&HFF000000 Or clsEnv.Fields.DefaultBackColor)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lblDefaultForeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDefaultForeColor.Click
        Try
            If (dlgColor.ShowDialog = Windows.Forms.DialogResult.OK) Then
                lblDefaultForeColor.BackColor = dlgColor.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lblDefaultBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDefaultBackColor.Click
        Try
            If (dlgColor.ShowDialog = Windows.Forms.DialogResult.OK) Then
                lblDefaultBackColor.BackColor = dlgColor.Color
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            ' ToArgb includes the alpha byte, so opaque colours are saved as negative numbers
            ' (white is -1), which Val in deserialize reads back unchanged.
            clsEnv.Fields.DefaultForeColor = lblDefaultForeColor.BackColor.ToArgb
            clsEnv.Fields.DefaultBackColor = lblDefaultBackColor.BackColor.ToArgb
            clsEnv.serialize()
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

End Class
