' Stand-in for the Revit host program (not Autodesk's code): does Revit's part of running one
' external command. Usage: mono Host.exe <manifest.addin> <command> <model.rvt>
Imports System.IO
Imports System.Reflection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Module Program
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length <> 3 Then
            Console.WriteLine("usage: Host.exe <manifest.addin> <command> <model.rvt>")
            Return 1
        End If
        Dim manifest = Path.GetFullPath(args(0))
        Dim addIn = XDocument.Load(manifest).Root.Elements("AddIn").FirstOrDefault(
            Function(a) CStr(a.Attribute("Type")) = "Command" AndAlso (Trim(a.<FullClassName>.Value) = args(1) OrElse Trim(a.<Text>.Value) = args(1)))
        If addIn Is Nothing Then
            Console.WriteLine("Revit host: no command " & args(1) & " in " & args(0))
            Return 1
        End If
        Dim text = Trim(addIn.<Text>.Value)
        Dim asmPath = Path.Combine(Path.GetDirectoryName(manifest), Trim(addIn.<Assembly>.Value))

        ' The add-in must see this host's RevitAPI, even if a copy of it lies beside the add-in; its
        ' other assemblies are found in its own folder.
        Dim api = GetType(IExternalCommand).Assembly
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(s, e)
                Dim name = New AssemblyName(e.Name).Name
                Dim beside = Path.Combine(Path.GetDirectoryName(asmPath), name & ".dll")
                Return If(name = api.GetName().Name, api, If(File.Exists(beside), Assembly.LoadFrom(beside), Nothing))
            End Function
        Dim command As IExternalCommand, uiapp As UIApplication
        Try
            command = CType(Activator.CreateInstance(Assembly.LoadFrom(asmPath).GetType(Trim(addIn.<FullClassName>.Value), True)), IExternalCommand)
            uiapp = New UIApplication(New Autodesk.Revit.ApplicationServices.Application())
            uiapp.OpenAndActivateDocument(args(2))
        Catch ex As Exception
            Console.WriteLine("Revit host: " & ex.Message)
            Return 1
        End Try

        Dim message As String = ""
        Dim result As Result
        Try
            result = command.Execute(New ExternalCommandData(uiapp), message, New ElementSet())
        Catch ex As Exception
            result = Result.Failed
            message = ex.ToString()
        End Try

        ' Modeless forms the command left open keep running, as they would inside Revit.
        While System.Windows.Forms.Application.OpenForms.Count > 0
            System.Windows.Forms.Application.Run(System.Windows.Forms.Application.OpenForms(0))
        End While

        Console.WriteLine("Revit host: " & text & " returned " & result.ToString() & If(result <> Result.Succeeded AndAlso message <> "", ": " & message, ""))
        Return If(result = Result.Failed, 1, 0)
    End Function
End Module
