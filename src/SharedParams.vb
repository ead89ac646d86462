''' <summary>
''' The values that the commands and forms hand each other during one Revit session.
''' </summary>
Module SharedParams
    ' The current (compFile1) and previous (compFile2) revisions being compared.
    Public compFile1 As String
    Public compFile2 As String
    ' The comparison project chosen in frmOpenDocs and the difference workbook beside it.
    Public SaveAsPath As String
    Public XLSPath As String
    ' The workbook last saved from the object selector.
    Public LastSave As String
    ' True once frmOpenDocs has everything the comparison needs.
    Public GoOn As Boolean
    ' True when the object selector is opened by the comparison command.
    Public LaunchedLocal As Boolean
    ' True when frmSelLinks has set both model paths again.
    Public SheetFileUpd As Boolean
    ' The view holding the difference workbook, handed from frmChanges to cmdChangeManager.
    Public difView As SpreadsheetGear.Windows.Forms.WorkbookView
    Public doc1 As Autodesk.Revit.DB.Document
    Public doc2 As Autodesk.Revit.DB.Document
End Module
