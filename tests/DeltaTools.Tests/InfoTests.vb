''' <summary>
''' The info window from its Execute, the first-run welcome and the help window's samples.
''' </summary>
Public Class InfoTests

    <Fact>
    Public Sub ShowsNoLicenceRefusesAnInvalidOneWritesAnEncryptedRequestAndResets()
        ' A machine with no user.config, whose settings were then saved once, as frmOpenDocs does.
        Dim appData = Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))
        ' Deletes each user.config in the DeltaTools.Tests_* folders two levels under local
        ' AppData, so that Reload starts from the defaults.
        For Each config In appData.GetDirectories().SelectMany(Function(d) d.GetDirectories("DeltaTools.Tests_*")).SelectMany(Function(d) d.GetFiles("user.config"))
            config.Delete()
        Next
        ' Tolerance 3 is saved and reloaded here. The later assertion of 10 then shows that the
        ' reset goes back to the defaults, not to the saved value.
        Global.DeltaTools.My.Settings.Reload()
        Settle(tolerance:=3)
        Global.DeltaTools.My.Settings.Save()
        Global.DeltaTools.My.Settings.Reload()
        OnUiThread(
            Sub(output)
                Dim folder = NewFolder()
                Dim invalid = Path.Combine(folder, "DeltaTools.lic")
                File.WriteAllText(invalid, "not a licence")
                Dim request = Path.Combine(folder, "DeltaTools.licreq")
                Dim shown As New List(Of String)
                Dim user As New User()
                ' The queue must follow the click order. Button1 opens a file dialog (given the
                ' invalid licence) and a message box. Button5 opens a save dialog for the request
                ' and then a message box. Button6 asks for confirmation, which is answered "Yes".
                user.Answer("frmInfo", Sub(f)
                                           Dim info = CType(f, frmInfo)
                                           shown.Add(info.lblLicStat.Text & " " & info.lblVer.Text)
                                           info.Button1.PerformClick()
                                           shown.Add(info.lblLicStat.Text)
                                           info.Button5.PerformClick()
                                           info.Button6.PerformClick()
                                       End Sub).File(invalid).Msg("OK").File(request).Msg("OK").Msg("Yes")

                Run(New c_cmdObjectInfo(), Model(folder, "Current"))

                ' Zero pending steps proves that every queued dialog appeared.
                Assert.Equal(0, user.Pending)
                Assert.Equal({"No Active License... Current Version: 1.0", "No Active License..."}, shown)
                Assert.StartsWith("Could not read license file", user.Messages(0))
                Assert.Equal({"Email license request file to licensing@zalmetix.example", "Reset all Delta Tools settings?"}, user.Messages.Skip(1))
                Assert.False(ActiveLic)

                ' The request file must not start with these four bytes, but its decrypted copy
                ' must, and that copy must then load as a 200 by 200 image.
                Dim png = {&H89, &H50, &H4E, &H47}.Select(Function(b) CByte(b)).ToArray()
                Assert.NotEqual(png, File.ReadAllBytes(request).Take(4))
                Dim decrypted = Path.Combine(folder, "request.png")
                ' Decrypts with the key and IV derived from the same passphrase that the add-in
                ' uses.
                EncryptOrDecryptFile(request, decrypted, CreateKey("ENCRYPTION_PASSPHRASE"), CreateIV("ENCRYPTION_PASSPHRASE"), CryptoAction.ActionDecrypt)
                Assert.Equal(png, File.ReadAllBytes(decrypted).Take(4))
                ' Image.FromFile keeps the file locked until it is disposed.
                Using qr = Image.FromFile(decrypted)
                    Assert.Equal(New Size(200, 200), qr.Size)
                End Using

                ' After the reset, the tolerance is back at its default and Ran is False again.
                Assert.Equal(10.0, Global.DeltaTools.My.Settings.ToleranceCheck)
                Assert.False(Global.DeltaTools.My.Settings.Ran)
            End Sub)
        ' Runs after OnUiThread, once every form is closed.
        Directory.Delete(LicenceFolder, True)
    End Sub

    <Fact>
    Public Sub WelcomesOnTheFirstRunOnly()
        Settle()
        ' With Ran False, the first run shows the welcome box, answered "No". A single noted
        ' message shows that the second run gave no welcome.
        Global.DeltaTools.My.Settings.Ran = False
        OnUiThread(
            Sub(output)
                Dim rvt = Model(NewFolder(), "Current")
                Dim user = New User().Msg("No")
                Run(New cmdObjectSelector(), rvt)
                ' The first selector is closed so that the Single check afterwards sees only the
                ' second run's selector.
                Application.OpenForms.OfType(Of frmSelector)().Single().Close()
                Run(New cmdObjectSelector(), rvt)

                Assert.Single(Application.OpenForms.OfType(Of frmSelector)())
                Assert.Equal(0, user.Pending)
                Assert.Single(user.Messages)
                Assert.StartsWith("Welcome to Delta Tools!", user.Messages(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpCopiesBothSamplesToItsFolder()
        Settle()
        ' frmHelp names C:\Temp\ZALMETIX\Delta Tools; Mono makes the drive a folder "C:" of the current one.
        Dim drive = Path.Combine(Environment.CurrentDirectory, "C:")
        ' Deleting any earlier copy first makes the existence checks below prove that this run did
        ' the copying.
        If Directory.Exists(drive) Then Directory.Delete(drive, True)
        OnUiThread(
            Sub(output)
                ' On frmInfo, Button3 opens the help window that the next line expects to find.
                Dim user = New User().Answer("frmInfo", Sub(f) CType(f, frmInfo).Button3.PerformClick())
                Run(New c_cmdObjectInfo(), Model(NewFolder(), "Current"))
                Dim help = Application.OpenForms.OfType(Of frmHelp)().Single()
                ' Mono's Process.Start refuses Explorer's argument, which ends in a backslash.
                Dim explorer = Record.Exception(Sub() help.Button1.PerformClick())
                ' The test passes either when no exception is thrown or when the one thrown is a
                ' Win32Exception.
                Assert.True(explorer Is Nothing OrElse TypeOf explorer Is ComponentModel.Win32Exception)
            End Sub)
        Assert.True(File.Exists(Path.Combine(drive, "Temp", "ZALMETIX", "Delta Tools", "Sample Model Rev 1.rvt")))
        Assert.True(File.Exists(Path.Combine(drive, "Temp", "ZALMETIX", "Delta Tools", "Sample Model Rev 2.rvt")))
    End Sub
End Class
