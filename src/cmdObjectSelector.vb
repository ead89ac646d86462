Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices

''' <summary>
''' This class only adds the Revit transaction and regeneration attributes; all behaviour comes from
''' the inherited Execute.
''' </summary>
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual)>
Public Class cmdObjectSelector
    Inherits c_cmdObjectSelector

End Class

Public Class c_cmdObjectSelector
    Implements IExternalCommand

    ''' <summary>
    ''' These Shared fields are overwritten on every run, so any code reading them sees the most
    ''' recent command's application, selection and command data.
    ''' </summary>
    Public Shared gvlf As globalvars
    Public Shared gvcmd As ExternalCommandData

    Public Function Execute(
    ByVal commandData As ExternalCommandData,
    ByRef message As String,
    ByVal elements As ElementSet) _
    As Result Implements IExternalCommand.Execute

        ' Marks this run as started on its own. The comparison command sets the same flag to True.
        LaunchedLocal = False

        If My.Settings.Ran = False Then
            ' The flag is set before the question is asked, so later runs reading this setting
            ' skip the welcome prompt whatever the answer.
            My.Settings.Ran = True
            Dim useranswer As Integer
            useranswer = MsgBox("Welcome to Delta Tools!" & vbCrLf & "This is your first run on this machine using this application." & vbCrLf & "Would you like to review important instructional information first?", vbYesNo, "ZALMETIX")
            ' Only a Yes answer opens help, and it is modal, so the selector appears after help
            ' closes.
            If useranswer = vbYes Then
                Dim frmHelpCl As New frmHelp
                frmHelpCl.ShowDialog()
            End If
        End If

        gvlf = New globalvars
        gvlf.globalapp = commandData.Application
        ' The ElementSet passed in by Revit is stored as given.
        gvlf.selectionSet = elements
        gvcmd = commandData

        Dim uiapp As UIApplication = commandData.Application
        Dim uidoc As UIDocument = uiapp.ActiveUIDocument
        Dim app As Autodesk.Revit.ApplicationServices.Application = uiapp.Application
        Dim doc As Document = uidoc.Document

        Dim frmSelectorDialog As New frmSelector
        ' The selector is shown modeless, so Execute returns Succeeded while the form stays open.
        frmSelectorDialog.Show()

        Return Result.Succeeded
    End Function
End Class
