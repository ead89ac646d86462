Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports System.Windows

''' <summary>
''' Manual transaction mode means Revit opens no transaction around this command, and Execute starts
''' none itself.
''' </summary>
<Transaction(TransactionMode.Manual)>
<Regeneration(RegenerationOption.Manual)>
Public Class c_cmdObjectInfo
    Implements IExternalCommand


    ''' <summary>
    ''' Shows the info dialog modally and changes nothing in the model.
    ''' </summary>
    Private Function Execute(ByVal commandData As ExternalCommandData,
    ByRef message As String,
    ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim frmInfoCl As New frmInfo
        ' ShowDialog blocks until the form closes, so Succeeded is returned only after the user
        ' dismisses the dialog.
        frmInfoCl.ShowDialog()
        Return Result.Succeeded
    End Function

End Class
