Imports zxing
Imports System.IO
Imports System.Drawing

''' <summary>
''' Checks the licence file stored under the user's application data folder and records whether the
''' licence is active. CheckL decrypts the file with the module's key and IV into a temporary file
''' and loads that file as a bitmap. It reorders the bitmap's pixels with a fixed-seed random
''' sequence, then reads a barcode with ZXing. It compares the barcode's fingerprint and expiry
''' fields with this machine and today's date, then sets ActiveLic and the ExpireDate fields. Any
''' exception reports an error and leaves the licence inactive.
''' </summary>
Module Licensing
    Private ThreadLic As Threading.Thread
    Private ShowLicDialog As Integer
    Private expiryDate As String

    ''' <summary>
    ''' Holds the result of the most recent CheckL call; False after a missing file, an expired
    ''' date, a fingerprint mismatch or any exception.
    ''' </summary>
    Public ActiveLic As Boolean
    ' The licence's expiry date, set by CheckL and shown by frmInfo.
    Public ExpireDateYear, ExpireDateMonth, ExpireDateDay As Integer
    ''' <summary>
    ''' Paired with bytIV for decrypting the licence file in CheckL.
    ''' </summary>
    Private bytKey As Byte() = Encryption.CreateKey("LICENSE_PASSPHRASE_PLACEHOLDER")
    ' Initialization vector.
    Private bytIV As Byte() = Encryption.CreateIV("LICENSE_PASSPHRASE_PLACEHOLDER")


    ''' <summary>
    ''' No return type is declared, so this returns Object, always holding the Boolean ActiveLic.
    ''' </summary>
    Public Function CheckL()

        Dim strLicKey As String
        ActiveLic = True


        Try
            If My.Computer.FileSystem.FileExists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ZALMETIX\DeltaTools.lic") = True Then


                ' This machine's fingerprint, compared later with the first field of the decoded
                ' barcode text.
                strLicKey = FingerPrint.Value()


                ' Decryption writes a separate ._lic file; that file is read as an image below and
                ' deleted after the checks.
                Encryption.EncryptOrDecryptFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ZALMETIX\DeltaTools.lic", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ZALMETIX\DeltaTools._lic", bytKey, bytIV, Encryption.CryptoAction.ActionDecrypt)


                Dim bitmap1 As Bitmap

                ' Image.FromFile locks the file until disposal, so the pixels are copied into
                ' bitmap1 before the Using block ends, letting the delete below succeed.
                Using licenseImage = CType(Image.FromFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ZALMETIX\DeltaTools._lic"), Bitmap)

                    ' Index of the last pixel; a 100x100 image gives 9999.
                    Dim totalSwap = licenseImage.Width * licenseImage.Height - 1
                    ' Create a helper array, "used", to reduce the chance of
                    ' swapping the same pixels multiple times
                    Dim used = New Boolean(totalSwap) {}
                    ' Init random number generator
                    Dim random = New Random(666)

                    Dim i = 0

                    Do Until i >= totalSwap
                        Dim n As Integer

                        Do
                            ' Shuffle
                            n = random.[Next](0, totalSwap)
                        Loop While used(n)

                        Encryption.swap(licenseImage, i, n)

                        ' Marking both indices stops either being chosen again as n or visited
                        ' again as i.
                        used(i) = True
                        used(n) = True

                        ' Moves i to the next index not already used as a swap partner.
                        Do
                            i += 1
                        Loop While i < totalSwap AndAlso used(i)

                    Loop

                    bitmap1 = New Bitmap(licenseImage)
                End Using

                Dim reader As BarcodeReader = New BarcodeReader With {
                    .AutoRotate = True,
                    .Options = New Common.DecodingOptions With {.TryHarder = True}
                }


                ' ZXing returns Nothing when no barcode is found, and reading Text then throws
                ' into the outer Catch.
                Dim resultT As Result = reader.Decode(bitmap1)
                Dim ResTest As String = resultT.Text
                ' Field 0 must equal the fingerprint; field 1 holds the expiry as year/month/day.
                Dim TextValue() As String = resultT.Text.Split("|"c)
                Dim ExpireDate As String() = TextValue(1).Split("/"c)
                ExpireDateYear = CInt(ExpireDate(0))
                ExpireDateMonth = CInt(ExpireDate(1))
                ExpireDateDay = CInt(ExpireDate(2))

                'expiry date

                Dim varYear As Integer = System.DateTime.Now.Year
                ' The date is rebuilt from its parts so the time of day is dropped from the
                ' comparison.
                Dim varMonth As Integer = System.DateTime.Now.Month
                Dim varDay As Integer = System.DateTime.Now.Day


                'Create the date.
                Dim currDate As New System.DateTime(varYear, varMonth, varDay)

                Dim expDate As New System.DateTime(ExpireDateYear, ExpireDateMonth, ExpireDateDay)


                ' The comparison is strict, so the licence still counts as valid on its expiry day
                ' itself.
                If currDate > expDate Then
                    Dim msg_txt As String
                    msg_txt = "This license has expired. Please obtain a new one."
                    MsgBox(msg_txt, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "ZALMETIX")
                    ActiveLic = False
                Else


                    ' A mismatch deactivates the licence without showing a message.
                    If TextValue(0) <> strLicKey Then
                        ActiveLic = False

                    Else
                        ActiveLic = True

                    End If


                End If

                ' Removes the decrypted copy; a failed delete is ignored and does not change the
                ' result.
                Try
                    My.Computer.FileSystem.DeleteFile(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\ZALMETIX\DeltaTools._lic")
                Catch ex As Exception

                End Try

            Else
                ' A missing licence file deactivates the licence without a message.
                ActiveLic = False
            End If
        Catch ex As Exception
            ' Failures in decrypting, decoding or parsing the date all arrive here, with the
            ' exception text appended to the message.
            MsgBox("Could not read license file, please contact ZALMETIX for support." & ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ZALMETIX")
            ActiveLic = False
        End Try
        Return ActiveLic

    End Function
End Module
