Imports System.Windows

Public Class frmHelp

    Private Sub frmHelp_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Set the web pane to be this application's location combined with a 
        'relative link referring to a page within the Help folder of the 
        'assembly location
        Dim sApp As String = Me.GetType().Assembly.Location
        ' Leaves the folder with its trailing backslash, e.g. "C:\Addins\DeltaTools.dll" becomes
        ' "C:\Addins\"; this holds only while the assembly file keeps that name.
        Dim sAppDir As String = sApp.Replace("DeltaTools.dll", "")

        WebBrowser1.Url = New Uri(sAppDir & "Help\ZALMETIX Delta Tools Instructions.html")
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies both sample revisions into a fixed temp folder, then opens it in Explorer. A missing
    ''' source file makes CopyFile throw before Explorer opens.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'Get this application's location, where the Help folder 
        'with the sample files resides
        Dim sApp As String = Me.GetType().Assembly.Location
        Dim sAppDir As String = sApp.Replace("DeltaTools.dll", "")

        'Create a temp dir
        If My.Computer.FileSystem.DirectoryExists("C:\Temp") Then
        Else
            My.Computer.FileSystem.CreateDirectory("C:\Temp")
        End If

        If My.Computer.FileSystem.DirectoryExists("C:\Temp\ZALMETIX") Then
        Else
            My.Computer.FileSystem.CreateDirectory("C:\Temp\ZALMETIX")
        End If

        If My.Computer.FileSystem.DirectoryExists("C:\Temp\ZALMETIX\Delta Tools") Then
        Else
            My.Computer.FileSystem.CreateDirectory("C:\Temp\ZALMETIX\Delta Tools")
        End If

        ' Older copies are removed first because CopyFile without overwrite throws when the target
        ' file already exists.
        If My.Computer.FileSystem.FileExists("C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 1.rvt") Then
            My.Computer.FileSystem.DeleteFile("C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 1.rvt")
        End If

        If My.Computer.FileSystem.FileExists("C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 2.rvt") Then
            My.Computer.FileSystem.DeleteFile("C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 2.rvt")
        End If

        My.Computer.FileSystem.CopyFile(sAppDir & "Help\Samples\Sample Model Rev 1.rvt", "C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 1.rvt")
        My.Computer.FileSystem.CopyFile(sAppDir & "Help\Samples\Sample Model Rev 2.rvt", "C:\Temp\ZALMETIX\Delta Tools\Sample Model Rev 2.rvt")

        System.Diagnostics.Process.Start("Explorer.exe", "C:\Temp\ZALMETIX\Delta Tools\")
    End Sub
End Class
