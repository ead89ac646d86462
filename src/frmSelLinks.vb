''' <summary>
''' Dialog that collects the current and previous model paths through two browse buttons sharing one
''' OpenFileDialog, then hands the paths to compFile1 and compFile2 and sets SheetFileUpd on
''' confirmation.
''' </summary>
Public Class frmSelLinks

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
            ' Both boxes must be non-empty; the paths are not checked for existence.
            If txtCurMod.Text <> "" And txtPrevMod.Text <> "" Then
            compFile1 = txtCurMod.Text
            compFile2 = txtPrevMod.Text
            ' SheetFileUpd is set only on this confirmed path.
            SheetFileUpd = True
            Me.Close()
        Else
            MsgBox("Please specify both paths.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "ZALMETIX")
        End If
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        OpenFileDialog1.Filter = "Revit Model|*.rvt*|All Files|*.*"
        ' vbCancel equals DialogResult.Cancel, so a cancelled dialog leaves the text box
        ' unchanged.
        If OpenFileDialog1.ShowDialog() <> vbCancel Then
            txtCurMod.Text = OpenFileDialog1.FileName
        End If

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        OpenFileDialog1.Filter = "Revit Model|*.rvt*|All Files|*.*"
        If OpenFileDialog1.ShowDialog() <> vbCancel Then
            txtPrevMod.Text = OpenFileDialog1.FileName
        End If

    End Sub
End Class
