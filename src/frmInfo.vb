Imports System.Windows.Forms
Imports System.IO
Imports System.Drawing.Imaging
Public Class frmInfo
    ''' <summary>
    ''' Key and IV are built once per form instance from the same passphrase, and are used only when
    ''' a license request is encrypted in Button5_Click.
    ''' </summary>
    Dim bytKey() As Byte = CreateKey("ENCRYPTION_PASSPHRASE")

    Dim bytIV() As Byte = CreateIV("ENCRYPTION_PASSPHRASE")


    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("http://zalmetix.example")
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Opens the help form as a separate window before closing this one, so the help stays open on
    ''' its own.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim hf As New frmHelp
        hf.Show()
        Me.Close()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Process.Start("http://zalmetix.example")
    End Sub

    ''' <summary>
    ''' Creates the per-user application data folder if it is missing, so later license copies have
    ''' a target. It then shows the license state that CheckL leaves in ActiveLic and the expiry
    ''' fields.
    ''' </summary>
    Private Sub frmInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        If My.Computer.FileSystem.DirectoryExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZALMETIX") Then

        Else
            My.Computer.FileSystem.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZALMETIX")
        End If

        Call CheckL()
        If ActiveLic = True Then
            lblLicStat.Text = "License Active!"
            lblLicDets.Text = "Expires: " & ExpireDateYear & "/" & ExpireDateMonth & "/" & ExpireDateDay
            lblLicStat.ForeColor = Color.Green
        Else
            lblLicStat.Text = "No Active License..."
            lblLicStat.ForeColor = Color.Red

        End If
        lblVer.Text = "Current Version: " & My.Settings.Ver

    End Sub

    ''' <summary>
    ''' Installs a chosen license file over the stored one, then refreshes the status labels the
    ''' same way the Load handler does.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "ZALMETIX License (DeltaTools.lic)|DeltaTools.lic|All files (*.*)|*.*"
        If Not OpenFileDialog1.ShowDialog() = DialogResult.Cancel Then


            Try
                ' CopyFile without the overwrite flag throws if the target exists, so any old
                ' license is deleted first.
                If My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZALMETIX\DeltaTools.lic") = True Then
                    My.Computer.FileSystem.DeleteFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZALMETIX\DeltaTools.lic")
                End If
                My.Computer.FileSystem.CopyFile(OpenFileDialog1.FileName, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\ZALMETIX\DeltaTools.lic")
            Catch ex As Exception
                MsgBox("An error has occured, please report to licensing@zalmetix.example" & vbCrLf & ex.ToString, MsgBoxStyle.Critical, "ZALMETIX")

            End Try
            ' Runs even after a failed copy, so the labels reflect whatever license is still on
            ' disk.
            Call CheckL()
            If ActiveLic = True Then
                lblLicStat.Text = "License Active!"
                lblLicDets.Text = "Expires: " & ExpireDateYear & "/" & ExpireDateMonth & "/" & ExpireDateDay
                lblLicStat.ForeColor = Color.Green
            Else
                lblLicStat.Text = "No Active License..."
                lblLicStat.ForeColor = Color.Red
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds a license request by rendering a QR code of the machine fingerprint and scrambling
    ''' its pixel order. The result is saved as PNG, encrypted into the chosen file, and the
    ''' unencrypted copy is removed.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim bmp As Bitmap = GenerateQRCode()
        Dim maxIndex As Integer = bmp.Width * bmp.Height - 1
        Dim swapped = New Boolean(maxIndex) {}
        ' The fixed seed makes the shuffle the same on every run for a bitmap of the same size.
        Dim rnd = New Random(666)
        Dim index2 = 0
        ' Walks index2 over the pixels not yet moved and pairs each with a random unmoved pixel
        ' below maxIndex. A 200 by 200 bitmap would give maxIndex 39999 and 40000 flags. Because
        ' Next excludes its upper bound, the last pixel is never chosen as a partner.
        Do While index2 < maxIndex
            Dim index1 As Integer
            Do
                index1 = rnd.Next(0, maxIndex)
            Loop While swapped(index1)
            swap(bmp, index2, index1)
            swapped(index2) = True
            swapped(index1) = True
            Do
                index2 += 1
            Loop While Not index2 >= maxIndex AndAlso swapped(index2)
        Loop
        SaveFileDialog1.Filter = "ZALMETIX License|DeltaTools.licreq"
        SaveFileDialog1.FileName = "DeltaTools.licreq"
        If Not SaveFileDialog1.ShowDialog() = DialogResult.Cancel Then
            ' The PNG is written under a temporary name, for example DeltaTools.licreq becoming
            ' DeltaTools._licreq, and then encrypted into the name the user picked.
            bmp.Save(SaveFileDialog1.FileName.Replace(".licreq", "._licreq"), ImageFormat.Png)
            EncryptOrDecryptFile(SaveFileDialog1.FileName.Replace(".licreq", "._licreq"), SaveFileDialog1.FileName, bytKey, bytIV, CryptoAction.ActionEncrypt)
            My.Computer.FileSystem.DeleteFile(SaveFileDialog1.FileName.Replace(".licreq", "._licreq"))
            MsgBox("Email license request file to licensing@zalmetix.example", MsgBoxStyle.Information, "ZALMETIX")
            Process.Start("Explorer.exe", $"/select,{SaveFileDialog1.FileName}")
        End If
    End Sub
    Private Function GenerateQRCode() As Bitmap
        Dim QR = New ZXing.QrCode.QRCodeWriter()
        ' Joins the fingerprint with today's date as year/month/day, without zero padding on month
        ' or day.
        Dim str = FingerPrint.Value() & "|" & DateTime.Now.Year & "/" & DateTime.Now.Month & "/" & DateTime.Now.Day
        Dim matrix = QR.encode(str, ZXing.BarcodeFormat.QR_CODE, 200, 200)
        Dim wr = New ZXing.BarcodeWriter()
        wr.Format = ZXing.BarcodeFormat.QR_CODE
        Return wr.Write(matrix)
    End Function

    ''' <summary>
    ''' Reset restores default values, and Save writes those defaults to storage before the form
    ''' closes.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If MsgBox("Reset all Delta Tools settings?", MsgBoxStyle.YesNo, "ZALMETIX") = MsgBoxResult.Yes Then
            My.Settings.Reset()
            My.Settings.Save()
            Me.Close()
        End If
    End Sub

End Class
