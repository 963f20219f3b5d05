''' <summary>
''' Console entry point that writes an XML add-in manifest for a host application into the
''' machine-wide common application data folder. Main builds the folder holding the add-in assembly
''' from the command-line arguments or, when there are none, from the executable's own directory. It
''' passes that folder to WriteXMLFile, which calls DirectoryExists to make sure the add-ins folder
''' exists and then writes four command entries that all point at the same assembly. The outcome is
''' shown in colour, and errors travel back to Main through the shared errormsg field passed by
''' reference.
''' </summary>
Module modMain

    ''' <summary>
    ''' Filled in by WriteXMLFile through its ByRef parameter and printed by Main only when writing
    ''' fails.
    ''' </summary>
    Private errormsg As String

    Sub Main(ByVal args() As String)

        Dim initPath As String = ""
        ' UBound of an empty argument array is -1, so this branch runs only when at least one
        ' argument was given.
        If UBound(args) >= 0 Then
            Dim i, n As Integer
            n = UBound(args)
            initPath = ""
            ' A path containing spaces arrives split across several arguments, so they are joined
            ' again with single spaces; for example "C:\My" and "Tools\" become " C:\My Tools\"
            ' before trimming.
            For i = 0 To n
                initPath = initPath & " " & args(i)
            Next i
            initPath = Trim(initPath)
            ' The trailing backslash is dropped because WriteXMLFile appends "\" before the
            ' assembly name, so "C:\My Tools\" becomes "C:\My Tools"; a path of a single character
            ' is left untouched.
            If Len(initPath) > 1 Then
                If Right(initPath, 1) = "\" Then
                    initPath = Mid(initPath, 1, Len(initPath) - 1)
                End If
            End If
        Else
            ' With no arguments the assembly is assumed to sit next to this executable.
            initPath = My.Application.Info.DirectoryPath
        End If

        Console.Title = "ZenteVel --- Adding XML plugin file"

        Console.WriteLine("***** START *****")
        Console.WriteLine(" >> Writing XML file...")
        If WriteXMLFile(initPath, errormsg) Then
            Console.WriteLine(" >> Done!   ")
            Console.ResetColor()
            Console.WriteLine("***** END   *****")
        Else
            Console.ForegroundColor = ConsoleColor.Red
            Console.WriteLine(" >> Failed!   ")
            Console.WriteLine(" >>" & errormsg)
            Console.Beep()
            Console.ResetColor()
            Console.WriteLine("***** END   *****")
            ' On failure the console waits for a key so the red message stays readable; on success
            ' the program ends immediately.
            Console.ReadKey()
        End If

    End Sub

    ' XML file: ZenleLixXRevit.addin 
    ' Check for XML file directory, create if necessary, and write file.
    ' This XML file must to be copies/installed in the following windows folder:
    ' C:\ProgramData\Autodesk\Revit\Addins\2016
    Private Function WriteXMLFile(ByVal intialpath As String, ByRef errormsg As String) As Boolean

        Try
            ' This holds only the common application data root for now; the full manifest path is
            ' appended after the folder check succeeds.
            Dim XMLFIleName As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' Escape turns characters such as & and < into XML entities, so a folder name
            ' containing them still gives well-formed Assembly elements.
            Dim dllpath As String = System.Security.SecurityElement.Escape(intialpath)
            ' DirectoryExists also creates the nested add-ins folder when it is missing, so it
            ' must run before the StreamWriter is opened.
            If DirectoryExists(XMLFIleName) Then
                XMLFIleName = XMLFIleName & "\Autodesk\Revit\Addins\2016\ZenleLixXRevit.addin"
                ' Passing False for append overwrites any earlier manifest, so running the tool
                ' again replaces the file instead of adding duplicate entries.
                Dim xmlfile As New IO.StreamWriter(Trim(XMLFIleName), False, System.Text.Encoding.UTF8)
                Console.WriteLine(" >>   " & XMLFIleName)
                xmlfile.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & " standalone=" & Chr(34) & "no" & Chr(34) & "?>")
                xmlfile.WriteLine("<RevitAddIns>")

                ' Each AddIn block registers one command class from the same assembly under its
                ' own fixed identifier; the identifiers must differ between blocks.
                xmlfile.WriteLine("  <AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                xmlfile.WriteLine("  <Assembly>" & dllpath & "\" & "ZenteVel.dll" & "</Assembly>")
                xmlfile.WriteLine("  <AddInId>CB874490-D764-4B85-8A5F-D5C5B9D1107A" & "</AddInId>")
                xmlfile.WriteLine("  <FullClassName>ZenteVel.NewModelExportCommand" & "</FullClassName>")
                xmlfile.WriteLine("  <Text>Export to Create New ETABS SAFE or SAP2000 Model..." & "</Text>")
                xmlfile.WriteLine("  <VisibilityMode>AlwaysVisible" & "</VisibilityMode>")
                xmlfile.WriteLine("  <LanguageType>Unknown" & "</LanguageType>")
                xmlfile.WriteLine("  <VendorId>CSIX" & "</VendorId>")
                xmlfile.WriteLine("  <VendorDescription>Example Engineering Software, www.vendor.example" & "</VendorDescription>")
                xmlfile.WriteLine("</AddIn>")

                xmlfile.WriteLine("<AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                xmlfile.WriteLine("  <Assembly>" & dllpath & "\" & "ZenteVel.dll" & "</Assembly>")
                xmlfile.WriteLine("  <AddInId>C3BC807D-0BEA-4971-B69B-B49796120995" & "</AddInId>")
                xmlfile.WriteLine("  <FullClassName>ZenteVel.UpdateModelExportCommand" & "</FullClassName>")
                xmlfile.WriteLine("  <Text>Export to Update Existing ETABS SAFE or SAP2000 Model..." & "</Text>")
                xmlfile.WriteLine("  <LanguageType>Unknown" & "</LanguageType>")
                xmlfile.WriteLine("  <VendorId>CSIX" & "</VendorId>")
                xmlfile.WriteLine("  <VendorDescription>Example Engineering Software, www.vendor.example" & "</VendorDescription>")
                xmlfile.WriteLine("</AddIn>")

                xmlfile.WriteLine("  <AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                xmlfile.WriteLine("  <Assembly>" & dllpath & "\" & "ZenteVel.dll" & "</Assembly>")
                xmlfile.WriteLine("  <AddInId>89F7AB6D-05AB-4b3e-97BD-6BB96030E96D" & "</AddInId>")
                xmlfile.WriteLine("  <FullClassName>ZenteVel.clsZENLELIXNewModel" & "</FullClassName>")
                xmlfile.WriteLine("  <Text>Import to Create New Revit Structure Project from ETABS SAFE or SAP2000..." & "</Text>")
                xmlfile.WriteLine("  <LanguageType>Unknown" & "</LanguageType>")
                xmlfile.WriteLine("  <VendorId>CSIX" & "</VendorId>")
                xmlfile.WriteLine("  <VendorDescription>Example Engineering Software, www.vendor.example" & "</VendorDescription>")
                xmlfile.WriteLine("</AddIn>")

                xmlfile.WriteLine("<AddIn Type=" & Chr(34) & "Command" & Chr(34) & ">")
                xmlfile.WriteLine("  <Assembly>" & dllpath & "\" & "ZenteVel.dll" & "</Assembly>")
                xmlfile.WriteLine("  <AddInId>ECC8D01F-5175-4b9e-85BB-F7290E639050" & "</AddInId>")
                xmlfile.WriteLine("  <FullClassName>ZenteVel.PlaceholderCommand" & "</FullClassName>")
                xmlfile.WriteLine("  <Text>Import to Update Existing Revit Structure Project from ETABS SAFE or SAP2000..." & "</Text>")
                xmlfile.WriteLine("  <LanguageType>Unknown" & "</LanguageType>")
                xmlfile.WriteLine("  <VendorId>CSIX" & "</VendorId>")
                xmlfile.WriteLine("  <VendorDescription>Example Engineering Software, www.vendor.example" & "</VendorDescription>")
                xmlfile.WriteLine("</AddIn>")

                ' The closing root tag must come after every AddIn block for the document to be
                ' well formed.
                xmlfile.WriteLine("</RevitAddIns>")
                ' Close flushes the buffered text to disk; the result is set to True only after
                ' that.
                xmlfile.Close()
                WriteXMLFile = True
            Else
                errormsg = "Unable to find and create directory '" & Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Autodesk\Revit\Addins\2015" & "'."
                WriteXMLFile = False
            End If
        Catch ex As Exception
            ' Any I/O or permission error, such as lacking write access to the shared folder, is
            ' turned into a message for Main rather than ending the program.
            errormsg = ex.Message
            WriteXMLFile = False
        End Try
    End Function

    ' Check if directory exists, if not create it.
    Private Function DirectoryExists(ByVal commonAppDataPath As String) As Boolean
        ' The add-ins subfolder is checked under the root passed in, not the root itself.
        If System.IO.Directory.Exists(commonAppDataPath & "\Autodesk\Revit\Addins\2016") Then
            DirectoryExists = True
            Exit Function
        End If
        ' CreateDirectory builds every missing intermediate folder in one call, so a bare root
        ' ends up with the full nested path.
        Dim di As IO.DirectoryInfo = IO.Directory.CreateDirectory(commonAppDataPath & "\Autodesk\Revit\Addins\2016")
        If di.Exists Then
            DirectoryExists = True
        Else
            DirectoryExists = False
        End If
    End Function

End Module
