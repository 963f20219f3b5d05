Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

'-----------------------------------------------------------------------------------
' Example host: does Revit's part for one command of the add-in and no more.
' Reads the manifest XMLPlugInFile wrote, loads the Assembly it names, creates the
' FullClassName of the entry picked on the command line (by its Text or AddInId),
' hands it a new project document with its (empty) selection, calls Execute and
' prints the Result and the message.
'-----------------------------------------------------------------------------------
Module modHost

    Function Main(ByVal args() As String) As Integer
        Dim manifestFile As String
        Dim manifest As XDocument
        Dim addIns As List(Of XElement)
        Dim pick As String
        Dim addIn As XElement

        manifestFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), _
                                    "Autodesk", "Revit", "Addins", "2016", "ZenleLixXRevit.addin")
        If Not File.Exists(manifestFile) Then
            Console.WriteLine("No manifest " & manifestFile & ": run XMLPlugInFile with the folder of ZenteVel.dll first.")
            Return 2
        End If

        manifest = XDocument.Parse(File.ReadAllText(manifestFile))
        addIns = manifest.Root.Elements("AddIn").Where(Function(a) CStr(a.Attribute("Type")) = "Command").ToList()

        'The Text may hold spaces, so the arguments are joined again
        pick = Trim(Join(args, " "))
        addIn = addIns.FirstOrDefault(Function(a) String.Equals(Trim(a.Element("Text").Value), pick, StringComparison.OrdinalIgnoreCase) _
                                           OrElse String.Equals(Trim(a.Element("AddInId").Value), pick, StringComparison.OrdinalIgnoreCase))
        If addIn Is Nothing Then
            Console.WriteLine("Usage: RevitHost <Text or AddInId of a command>. The manifest " & manifestFile & " holds:")
            For Each a As XElement In addIns
                Console.WriteLine("  " & Trim(a.Element("AddInId").Value) & "  " & Trim(a.Element("Text").Value))
            Next
            Return 1
        End If

        Return RunCommand(Trim(addIn.Element("Assembly").Value), Trim(addIn.Element("FullClassName").Value), _
                          Trim(addIn.Element("Text").Value))
    End Function

    '-----------------------------------------------------------------------------------
    ' Load the add-in, create the command and execute it on a new project
    '-----------------------------------------------------------------------------------
    Private Function RunCommand(ByVal assemblyPath As String, ByVal fullClassName As String, ByVal text As String) As Integer
        Dim addInAssembly As Assembly
        Dim command As IExternalCommand
        Dim uiDoc As UIDocument
        Dim uiApp As UIApplication
        Dim message As String = ""
        Dim cmdResult As Result

        'The manifest joins the folder and the DLL name with "\": on Linux a folder given as a
        'Linux path gives a real path once the separators are mapped
        If Path.DirectorySeparatorChar <> "\"c Then
            If assemblyPath Like "[A-Za-z]:*" Then
                Console.WriteLine("The manifest names the Windows path " & assemblyPath & ": run XMLPlugInFile with the folder of ZenteVel.dll.")
                Return 2
            End If
            assemblyPath = assemblyPath.Replace("\"c, Path.DirectorySeparatorChar)
        End If

        addInAssembly = Assembly.LoadFrom(assemblyPath)
        command = TryCast(addInAssembly.CreateInstance(fullClassName), IExternalCommand)
        If command Is Nothing Then
            Console.WriteLine(fullClassName & " is not an external command in " & assemblyPath)
            Return 2
        End If

        'A new project document; nothing is selected in it
        uiDoc = New UIDocument(New Document())
        uiApp = New UIApplication(New Autodesk.Revit.ApplicationServices.Application(), uiDoc)

        Console.WriteLine("Executing " & fullClassName & " (" & text & ")")
        cmdResult = command.Execute(New ExternalCommandData(uiApp), message, New ElementSet())
        Console.WriteLine("Result: " & cmdResult.ToString())
        Console.WriteLine("Message: " & message)
        Return 0
    End Function

End Module
