' Collects the current and previous model paths, a template path, a materials flag and a
' tolerance, then hands them to shared variables for the comparison. On load, the controls are
' filled from application settings. Three browse buttons fill the path boxes through one shared
' open dialog. Button3 checks the inputs, saves the settings and asks where to save the comparison
' project. It sets GoOn and closes the form only when every path is filled in.
Imports System.IO

Public Class frmOpenDocs


    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        If txtCurMod.Text = "" Then
            MsgBox("Please specify the current revision of the model to analyze.", MsgBoxStyle.Information, "ZALMETIX")
            Exit Sub
        End If
        If txtPrevMod.Text = "" Then
            MsgBox("Please specify the previous revision of the model to analyze.", MsgBoxStyle.Information, "ZALMETIX")
            Exit Sub
        End If
        If txtTemplate.Text = "" Then
            MsgBox("Please specify a template file.", MsgBoxStyle.Information, "ZALMETIX")
            Exit Sub
        End If

        ' Settings are saved before the save dialog opens, so they persist even if the user then
        ' cancels.
        My.Settings.MaterialsCheck = cbMaterials.Checked
        My.Settings.ToleranceCheck = txtTolerance.Text
        My.Settings.TemplateFile = txtTemplate.Text
        My.Settings.Save()

        compFile1 = txtCurMod.Text
        compFile2 = txtPrevMod.Text
        SaveFileDialog1.Filter = "Revit Comparison Project|*.rvt"
        ' Swaps the current model's file name for "Comparison Project" plus year-month-day, in the
        ' same folder. Month and day are not zero-padded.
        SaveFileDialog1.FileName = Path.Combine(Path.GetDirectoryName(txtCurMod.Text), "Comparison Project " & DateTime.Now.Year & "-" & DateTime.Now.Month & "-" & DateTime.Now.Day & Path.GetExtension(txtCurMod.Text))
        ' On cancel the form stays open with GoOn False, so the user can adjust the inputs and try
        ' again.
        If SaveFileDialog1.ShowDialog = DialogResult.Cancel Then
            GoOn = False
            Exit Sub
        Else
            SaveAsPath = SaveFileDialog1.FileName
            ' The Excel report sits beside the project, e.g. C:\Jobs\Comparison Project.rvt gives
            ' C:\Jobs\Comparison Project.xlsx.
            XLSPath = Path.ChangeExtension(SaveFileDialog1.FileName, ".xlsx")
        End If

        ' GoOn ends True only when the template, both model paths and the save file name are all
        ' non-empty, and only then does the form close.
        GoOn = True

        If txtTemplate.Text = "" Then
            GoOn = False
        End If
        If txtCurMod.Text = "" Then
            GoOn = False
        End If
        If txtPrevMod.Text = "" Then
            GoOn = False
        End If
        If SaveFileDialog1.FileName = "" Then
            GoOn = False
        End If
        If GoOn = False Then
            MsgBox("Insuffiecient information", MsgBoxStyle.Information, "ZALMETIX")
            Exit Sub
        End If

        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The pattern *.rvt* also matches any extension that begins with rvt.
        OpenFileDialog1.Filter = "Revit Model|*.rvt*|All Files|*.*"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub


        txtCurMod.Text = OpenFileDialog1.FileName

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        OpenFileDialog1.Filter = "Revit Model|*.rvt*|All Files|*.*"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub


        txtPrevMod.Text = OpenFileDialog1.FileName

    End Sub

    Private Sub frmOpenDocs_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtTolerance.Text = My.Settings.ToleranceCheck.ToString()
        cbMaterials.Checked = My.Settings.MaterialsCheck
        ' "None" selects the bundled template beside the assembly, e.g. C:\Addins\DeltaTools.dll
        ' gives C:\Addins\Template\Change Manager Template.rvt; Replace drops every occurrence of
        ' the DLL name from the path.
        If My.Settings.TemplateFile = "None" Then
            Dim fullAssPath As String = Me.GetType().Assembly.Location
            Dim assDir As String = fullAssPath.Replace("DeltaTools.dll", "")
            txtTemplate.Text = assDir & "Template\Change Manager Template.rvt"
        Else
            txtTemplate.Text = My.Settings.TemplateFile
        End If
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' The template is chosen with the same filter as the models.
        OpenFileDialog1.Filter = "Revit Model|*.rvt*|All Files|*.*"

        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub


        txtTemplate.Text = OpenFileDialog1.FileName
    End Sub
End Class
