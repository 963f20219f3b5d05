' Collects warning messages in memory, grouped under named sections, and writes them as one XML
' file beside the log file. Callers run OpenXMLFile first, which opens the writer, creates the
' section list and adds a control section. They then call XMLMainElementAdd to pick the current
' section and XMLAddChildNode to add warnings to it. WriteXMLElements then writes everything and
' CloseXMLFile releases the writer. The writer, the section list and the current section index are
' module-level state shared by all of these calls.
Option Explicit On


Imports System.Reflection
Imports Autodesk.Revit.DB
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Xml

Module modXMLWriter

    ''' <summary>
    ''' Created by OpenXMLFile and released by CloseXMLFile; the write and close routines return
    ''' early while it is Nothing.
    ''' </summary>
    Dim wWriter As XmlTextWriter
    Friend XMLFileName As String
    ''' <summary>
    ''' Index into XMLMainElements of the section that XMLAddChildNode adds to; XMLMainElementAdd
    ''' sets it. It starts at 0, which after OpenXMLFile is the control section.
    ''' </summary>
    Dim CurrentXMLMainElement As Integer
    Friend XMLFileOpened As Boolean = False
    Friend XMLMainElements As List(Of strXMLMainElement)

    Friend Sub OpenXMLFile()

        XMLFileOpened = False

        ' The XML file takes the log file's path with its extension replaced, so "run.log" becomes
        ' "run.xml".
        XMLFileName = System.IO.Path.ChangeExtension(modLogFile.LogFileName, "xml")
        Try
            wWriter = New XmlTextWriter(XMLFileName, System.Text.Encoding.UTF8)
        Catch ex As Exception
            MessageBox.Show("The file " & XMLFileName & " cannot be written out.")

            ' On failure XMLFileOpened stays False and the section list is not created, so later
            ' XMLMainElementAdd and GetTotalWarningsInXML calls have no list to work on.
            Return
        End Try

        XMLFileOpened = True
        InitializeXMLElements()
        ' The control section is always added first, so it is written as the first section.
        XMLAddControlNode()
    End Sub

    Friend Sub WriteXMLElements()

        If (wWriter Is Nothing) Or (XMLFileOpened = False) Then
            Return
        End If
        If (XMLMainElements Is Nothing) Then
            Return
        End If
        Try

            wWriter.WriteStartDocument()
            wWriter.WriteComment("Created at " & Date.Now.ToString("hh:mm:ss"))
            ' Every section becomes a child of one root element.
            wWriter.WriteStartElement(GetXMLFriendlyName("Main"))

            For i As Integer = 0 To XMLMainElements.Count - 1
                ' A section is skipped only when it has no warnings, no attributes and an empty
                ' value. The control section always has four attributes, so it is always written.
                If XMLMainElements(i).ChildNodes.Count = 0 And _
                   XMLMainElements(i).Attributes.Count = 0 And _
                   String.IsNullOrEmpty(XMLMainElements(i).Value) Then _
                    Continue For

                With XMLMainElements(i)
                    wWriter.WriteStartElement(GetXMLFriendlyName(.Name))

                    For Each att As KeyValuePair(Of String, String) In .Attributes
                        ' Attributes are written as child elements, with the key as the tag and
                        ' the value as text, not as XML attributes.
                        wWriter.WriteElementString(GetXMLFriendlyName(att.Key), GetXMLFriendlyText(att.Value))
                    Next

                    For Each child As strXMLChildNode In .ChildNodes
                        WriteOneChild(child)
                    Next
                    ' A section with an empty value gets the text "0" after its child elements.
                    If .Value <> "" Then
                        wWriter.WriteValue(GetXMLFriendlyText(.Value))
                    Else
                        wWriter.WriteValue(GetXMLFriendlyText("0"))
                    End If
                    wWriter.WriteEndElement()
                End With
            Next

            wWriter.WriteEndElement()
            wWriter.WriteEndDocument()

        Catch ex As Exception
            ' After any write error the writer is closed, and the document stays unfinished.
            wWriter.Close()
        End Try

    End Sub


    Friend Sub WriteOneChild(ByVal node As strXMLChildNode)
        Try
            With node
                wWriter.WriteStartElement(GetXMLFriendlyName(.Name))
                ' The nature string is used as the tag as it is, without going through
                ' GetXMLFriendlyName.
                wWriter.WriteElementString(.nature, GetXMLFriendlyText(.msg))
                If .RevitElementID.Count > 0 Then
                    Dim sElementIDs As String = ""
                    Dim i As Integer = 0
                    ' The IDs come from a SortedSet, so they are joined in ascending order. For
                    ' example, adding 40, 7 and 12 gives "7, 12, 40", with no comma after the last
                    ' one.
                    For Each id As Integer In .RevitElementID
                        i += 1
                        If i < .RevitElementID.Count Then
                            sElementIDs = sElementIDs & id & ", "
                        Else
                            sElementIDs = sElementIDs & id
                        End If
                    Next
                    wWriter.WriteElementString(GetXMLFriendlyName("Element-List"), GetXMLFriendlyText(sElementIDs))
                End If
                wWriter.WriteEndElement()
            End With

        Catch ex As Exception
        End Try
    End Sub

    Friend Sub CloseXMLFile()
        If (wWriter Is Nothing) Or (XMLFileOpened = False) Then
            Return
        End If

        Try
            wWriter.Close()
            wWriter = Nothing
        Catch ex As Exception
        End Try

    End Sub

    Private Sub InitializeXMLElements()
        XMLMainElements = New List(Of strXMLMainElement)
    End Sub

    Private Sub XMLAddControlNode()

        ' These names line up by position with AttributesValues below. The section's
        ' SortedDictionary stores them by key, so they are written in key order.
        Dim AttributesNames As List(Of String) = New List(Of String) From _
            {
                "CSixRevit-Revit-Structure-API-Version", _
                "CSixRevit-Revit-Structure-API-Build", _
                "Current-Revit-Structure-Version", _
                "Current-Revit-Structure-Build" _
            }

        Dim AttributesValues As List(Of String) = New List(Of String) From _
            {
                RevitRelease, _
                RevitDBUtils.RevitBuild(), _
                CurrentRevitRelease, _
                CurrentRevitBuild _
            }

        XMLMainElementAdd("Control-Information", "", 4, AttributesNames, AttributesValues)

    End Sub

    ''' <summary>
    ''' When a section with this name already exists, it only becomes current again; the new value
    ''' and attributes are ignored. NumberAttributes is not read.
    ''' </summary>
    Friend Sub XMLMainElementAdd(ByVal Name As String, ByVal Value As String, ByVal NumberAttributes As Integer, ByVal AttributesNames As List(Of String), ByVal AttributesValues As List(Of String))
        Dim Exists As Boolean

        For i As Integer = 0 To XMLMainElements.Count - 1
            If XMLMainElements(i).Name = Name Then
                Exists = True
                CurrentXMLMainElement = i
                Exit For
            End If
        Next

        If Not Exists Then
            XMLMainElements.Add(New strXMLMainElement(Name, AttributesNames, AttributesValues, Value))
            CurrentXMLMainElement = XMLMainElements.Count - 1
        End If

    End Sub

    Friend Sub XMLAddChildNode(ByVal nature As String, ByVal message As String, ByVal ElementId As Integer)

        Dim Exists As Boolean
        If XMLMainElements Is Nothing Then Return

        ' A warning always goes to the section chosen by the latest XMLMainElementAdd call.
        With XMLMainElements(CurrentXMLMainElement)

            For Each wc As strXMLChildNode In .ChildNodes
                Exists = False
                ' Warnings are merged by nature and message together. A repeat only adds its
                ' element ID to the existing warning, and the SortedSet drops an ID that is
                ' already there.
                If ((wc.nature = nature) AndAlso (wc.msg = message)) Then
                    If ElementId <> 0 Then wc.RevitElementID.Add(ElementId)
                    Exists = True
                    Exit For
                End If
            Next

            If Not Exists Then
                ' Str puts a leading space before positive numbers, which Trim removes. A section
                ' with two warnings names its next one "Warning3".
                Dim NewName As String = "Warning" & Trim(Str(XMLMainElements(CurrentXMLMainElement).ChildNodes.Count + 1))
                Dim NewChild As strXMLChildNode = New strXMLChildNode(NewName, nature, message)
                XMLMainElements(CurrentXMLMainElement).ChildNodes.Add(NewChild)
                ' An ElementId of 0 records the warning with no element.
                If ElementId <> 0 Then NewChild.RevitElementID.Add(ElementId)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Removes each listed punctuation character and space and keeps every other character. For
    ''' example, "Element-List" becomes "ElementList" and "Control-Information" becomes
    ''' "ControlInformation".
    ''' </summary>
    Private Function GetXMLFriendlyName(ByVal inText As String) As String

        Dim S1 As String 'Current string to be analyzed a character at the time
        GetXMLFriendlyName = ""

        For i As Integer = 1 To Len(inText)
            S1 = Mid(inText, i, 1)
            Select Case S1
                Case "&"
                Case "<"
                Case ">"
                Case "+"
                Case "-"
                Case "/"
                Case "\"
                Case "%"
                Case "^"
                Case "!"
                Case "@"
                Case "#"
                Case "*"
                Case "="
                Case "~"
                Case "`"
                Case ","
                Case "_"
                Case "."
                Case "?"
                Case "["
                Case "]"
                Case "{"
                Case "}"
                Case "|"
                Case ":"
                Case ";"
                Case "'"
                Case """"
                Case "("
                Case ")"
                Case " "
                Case Else
                    GetXMLFriendlyName = GetXMLFriendlyName & S1
            End Select
        Next

    End Function

    ''' <summary>
    ''' The text unchanged (Nothing gives ""): the XmlTextWriter escapes &amp;, &lt; and &gt; itself,
    ''' so replacing them here would escape them twice.
    ''' </summary>
    Private Function GetXMLFriendlyText(ByVal inText As String) As String

        GetXMLFriendlyText = If(inText, "")

    End Function

    ''' <summary>
    ''' Counts distinct warnings, meaning nature and message pairs, across all sections. An element
    ''' ID added to an existing warning does not change the count.
    ''' </summary>
    Friend Function GetTotalWarningsInXML() As Integer

        GetTotalWarningsInXML = 0
        For i As Integer = 0 To XMLMainElements.Count - 1
            GetTotalWarningsInXML = GetTotalWarningsInXML + XMLMainElements(i).ChildNodes.Count
        Next
    End Function

    ''' <summary>
    ''' One top-level section: its value, its attributes sorted by key, and its warnings in the
    ''' order they were added.
    ''' </summary>
    Friend Class strXMLMainElement
        Friend Name As String
        Friend Value As String
        Friend Attributes As SortedDictionary(Of String, String)
        Friend ChildNodes As List(Of strXMLChildNode)

        Friend Sub New(ByVal n As String, ByVal attNames As List(Of String), ByVal attVals As List(Of String), ByVal v As String)
            Name = n
            Attributes = New SortedDictionary(Of String, String)
            ' If either list is Nothing or their counts differ, the section gets no attributes. A
            ' repeated name keeps the last value given for it.
            If (Not attNames Is Nothing) AndAlso (Not attVals Is Nothing) AndAlso (attNames.Count = attVals.Count) Then
                For i As Integer = 0 To attNames.Count - 1
                    Attributes(attNames(i)) = attVals(i)
                Next i
            End If
            Value = v
            ChildNodes = New List(Of strXMLChildNode)
        End Sub

    End Class

    ''' <summary>
    ''' One distinct warning. Its Name is the "WarningN" tag and nature is the tag for its message;
    ''' the element IDs stay sorted and never repeat.
    ''' </summary>
    Friend Class strXMLChildNode
        Friend Name As String
        Friend nature As String
        Friend msg As String
        Friend RevitElementID As SortedSet(Of Integer)

        Friend Sub New(ByVal n As String, ByVal nt As String, ByVal m As String)
            Name = n
            nature = nt
            msg = m
            RevitElementID = New SortedSet(Of Integer)
        End Sub

    End Class

End Module
