Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Identifies this machine for the licence: a hash of what the runtime can read of it, the same
''' on every call.
''' </summary>
Module FingerPrint
    Public Function Value() As String
        Dim machine As String = Environment.MachineName & "|" & Environment.ProcessorCount & "|" & Environment.OSVersion.Platform
        If File.Exists("/etc/machine-id") Then
            machine = machine & "|" & File.ReadAllText("/etc/machine-id").Trim()
        End If
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(machine))).Replace("-", "").Substring(0, 32)
        End Using
    End Function
End Module
