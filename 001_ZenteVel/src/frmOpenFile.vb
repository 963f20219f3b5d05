' Declares an empty class, with Revit database and structure namespaces imported.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure

Public Class frmOpenFile

End Class
