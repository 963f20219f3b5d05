Public Class ManifestTests

    <Theory>
    <InlineData("C:\Program Files\Zente Vel", "C:\Program", "Files\Zente", "Vel\")>
    <InlineData("C:\R&D <Revit>\Zente Vel", "C:\R&D", "<Revit>\Zente", "Vel")>
    Public Sub MainWritesTheFourCommandsWithTheRejoinedFolder(folder As String, ParamArray args() As String)
        modMain.Main(args)

        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) &
            "\Autodesk\Revit\Addins\2016\ZenleLixXRevit.addin"
        Dim addIns = XDocument.Load(path).Root.Elements("AddIn").ToList()

        Assert.Equal(4, addIns.Count)
        Assert.All(addIns, Sub(a) Assert.Equal(folder & "\ZenteVel.dll", a.Element("Assembly").Value))
        Dim classes = addIns.ToDictionary(Function(a) a.Element("AddInId").Value.ToUpperInvariant(), Function(a) a.Element("FullClassName").Value)
        Assert.Equal("ZenteVel.NewModelExportCommand", classes("CB874490-D764-4B85-8A5F-D5C5B9D1107A"))
        Assert.Equal("ZenteVel.UpdateModelExportCommand", classes("C3BC807D-0BEA-4971-B69B-B49796120995"))
        Assert.Equal("ZenteVel.clsZENLELIXNewModel", classes("89F7AB6D-05AB-4B3E-97BD-6BB96030E96D"))
        Assert.Equal("ZenteVel.PlaceholderCommand", classes("ECC8D01F-5175-4B9E-85BB-F7290E639050"))
    End Sub

End Class
