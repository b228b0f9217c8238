' Collects warning entries in memory and writes them to an XML file. XMLMainElements holds one
' entry per named section, each with sorted attributes and a list of child nodes. The expected
' order is: SetXMLFileName and InitializeXMLElements, then XMLMainElementAdd (or
' XMLAddControlNode) to pick a section, XMLAddChildNode for each warning, and finally OpenXMLFile,
' WriteXMLElements and CloseXMLFile. CurrentXMLMainElement is the shared link between the add
' methods: XMLAddChildNode appends to whichever section was added or selected last. Element names
' have punctuation stripped and text is escaped by hand before being written raw.
Imports System.Xml
Module modXMLWriter

    Private wWriter As XmlTextWriter
    Public XMLFileName As String


    ''' <summary>
    ''' Index into XMLMainElements of the section that XMLAddChildNode appends to. Only
    ''' XMLMainElementAdd sets it, and InitializeXMLElements does not reset it.
    ''' </summary>
    Private CurrentXMLMainElement As Integer


    Public XMLMainElements As Generic.List(Of strXMLMainElement)


    Public Function SetXMLFileName(ByVal inString As String) As Boolean

        XMLFileName = inString

        Return True

    End Function

    Public Function OpenXMLFile() As Boolean


        Try
            ' Creates or overwrites the file. On failure, such as a bad path or a locked file, the
            ' method returns False and wWriter is not reassigned.
            wWriter = New XmlTextWriter(XMLFileName, System.Text.Encoding.UTF8)
        Catch Exc As Exception
            Return False
        End Try

        Return True

    End Function


    Public Sub WriteXMLElements()

        ' Nothing is written unless a file has been opened and the list has been initialized.
        If wWriter Is Nothing Or XMLMainElements Is Nothing Then Exit Sub


        ' Write the XML file header
        Try
            wWriter.WriteStartDocument()
            ' The comment records only the time of day on a 12-hour clock.
            wWriter.WriteComment("Created at " & Date.Now.ToString("hh:mm:ss"))

            wWriter.WriteStartElement(GetXMLFriendlyName("Main"))

            For counter As Integer = 0 To XMLMainElements.Count - 1

                ' A section with no children, no attributes and an empty or Nothing value is left
                ' out of the file entirely.
                If XMLMainElements(counter).ChildNodes.Count = 0 And XMLMainElements(counter).Attributes.Count = 0 And String.IsNullOrEmpty(XMLMainElements(counter).Value) Then
                    Continue For
                End If


                Dim sXMLMainElement As strXMLMainElement
                sXMLMainElement = XMLMainElements(counter)


                wWriter.WriteStartElement(GetXMLFriendlyName(sXMLMainElement.Name))

                ' Attributes are written as child elements, not as XML attributes. They come out
                ' in key order because Attributes is a SortedDictionary.
                For Each kvp As KeyValuePair(Of String, String) In sXMLMainElement.Attributes
                    wWriter.WriteStartElement(GetXMLFriendlyName(kvp.Key))
                    wWriter.WriteRaw(GetXMLFriendlyText(kvp.Value))
                    wWriter.WriteEndElement()
                Next

                For Each rChildNode As strXMLChildNode In sXMLMainElement.ChildNodes

                    WriteOneChild(rChildNode)

                Next

                ' A section with an empty value still gets text: the literal "0" is written after
                ' its children.
                If sXMLMainElement.Value <> "" Then wWriter.WriteRaw(GetXMLFriendlyText(sXMLMainElement.Value)) Else wWriter.WriteRaw(GetXMLFriendlyText("0"))


                wWriter.WriteEndElement()

                sXMLMainElement = Nothing

            Next

            wWriter.WriteEndElement()

            wWriter.WriteEndDocument()

        Catch Exc As Exception
            ' On any error the partly written document is closed. wWriter keeps its reference, so
            ' a later CloseXMLFile closes it again inside its own Try.
            wWriter.Close()
            Exit Sub
        End Try


    End Sub

    ''' <summary>
    ''' Writes one node as an element named by the node's name, containing an element named by
    ''' nature (used without stripping), the escaped message and an optional ID list. Exceptions are
    ''' swallowed, so WriteXMLElements carries on with the next node.
    ''' </summary>
    Public Sub WriteOneChild(ByVal node As strXMLChildNode)

        Try
            With node
                wWriter.WriteStartElement(GetXMLFriendlyName(.Name))

                wWriter.WriteStartElement(.nature)
                wWriter.WriteRaw(GetXMLFriendlyText(.msg))
                wWriter.WriteEndElement()

                ' The IDs are joined with commas in ascending order because RevitElementID is a
                ' SortedSet. For example, IDs added as 12 then 7 produce "7, 12".
                If .RevitElementID.Count > 0 Then
                    Dim eIds As String = ""
                    Dim idCounter As Integer = 0
                    For Each eId As Integer In .RevitElementID
                        idCounter += 1
                        If idCounter < .RevitElementID.Count Then
                            eIds += CStr(eId) & ", "
                        Else
                            eIds += CStr(eId)
                        End If
                    Next
                    ' GetXMLFriendlyName strips the hyphen, so the written element is ElementList.
                    wWriter.WriteStartElement(GetXMLFriendlyName("Element-List"))
                    wWriter.WriteRaw(GetXMLFriendlyText(eIds))
                    wWriter.WriteEndElement()
                End If

                wWriter.WriteEndElement()

            End With
        Catch Exc As Exception
        End Try
    End Sub


    Public Sub CloseXMLFile()

        Try
            wWriter.Close()
            wWriter = Nothing
        Catch Exc As Exception

        End Try

    End Sub

    Public Sub InitializeXMLElements()

        ' Replaces any earlier list and discards all entries collected so far.
        XMLMainElements = New Generic.List(Of strXMLMainElement)

    End Sub

    Public Sub XMLAddControlNode()

        ' The four names are paired with the four values by position. Once the hyphens are
        ' stripped, they become element names such as CydeRenRevitStructureAPIVersion.
        XMLMainElementAdd("Control-Information", "", 4, _
                          New Generic.List(Of String) From {"CydeRen-Revit-Structure-API-Version", "CydeRen-Revit-Structure-API-Build", "Current-Revit-Structure-Version", "Current-Revit-Structure-Build"}, _
                          New Generic.List(Of String) From {"2015", RevitDBUtils.RevitBuild(), CurrentRevitRelease, CurrentRevitBuild})

    End Sub


    ''' <summary>
    ''' Finds a section by exact name or creates it, and makes it current either way. If the name
    ''' already exists, the Value and attributes passed in are ignored and the existing ones are
    ''' kept.
    ''' </summary>
    Public Sub XMLMainElementAdd(ByVal Name As String, ByVal Value As String, ByVal NumberAttributes As Integer, ByVal AttributesNames As Generic.List(Of String), ByVal AttributesValues As Generic.List(Of String))

        Dim ElementFound As Boolean

        For counter As Integer = 0 To XMLMainElements.Count - 1
            If XMLMainElements(counter).Name = Name Then
                ElementFound = True
                CurrentXMLMainElement = counter
                Exit For

            End If

        Next

        If Not ElementFound Then
            XMLMainElements.Add(New strXMLMainElement(Name, AttributesNames, AttributesValues, Value))
            CurrentXMLMainElement = XMLMainElements.Count - 1

        End If


    End Sub

    Friend Sub XMLAddChildNode(ByVal nature As String, ByVal message As String, ByVal ElementId As Integer)
        If XMLMainElements Is Nothing Then Exit Sub
        Dim sXMLMainElement As strXMLMainElement
        ' At least one XMLMainElementAdd call must come first so that CurrentXMLMainElement points
        ' at an existing entry.
        sXMLMainElement = XMLMainElements.Item(CurrentXMLMainElement)
        Dim ChildsNodeFound As Boolean = False
        ' Warnings are de-duplicated by nature and message together. A repeat does not create a
        ' new node; it only adds its element ID to the existing node. An ElementId of 0 means no
        ' ID is recorded.
        For Each cn As strXMLChildNode In sXMLMainElement.ChildNodes
            ChildsNodeFound = False
            If cn.nature = nature AndAlso cn.msg = message Then
                If Not ElementId = 0 Then cn.RevitElementID.Add(ElementId)
                ChildsNodeFound = True
                Exit For
            End If
        Next
        If Not ChildsNodeFound Then
            ' Nodes are numbered by their position in the section. Str puts a leading space before
            ' positive numbers and Trim removes it, so the third distinct warning becomes
            ' "Warning3".
            Dim NodeName As String = "Warning" & Trim(Str(XMLMainElements(CurrentXMLMainElement).ChildNodes.Count + 1))
            Dim oWarning As New strXMLChildNode(NodeName, nature, message)
            XMLMainElements(CurrentXMLMainElement).ChildNodes.Add(oWarning)
            ' Adding the ID after the node is already in the list still works, because
            ' strXMLChildNode is a class and the list holds the same instance.
            If Not ElementId = 0 Then oWarning.RevitElementID.Add(ElementId)
        End If
        sXMLMainElement = Nothing
    End Sub
    ''' <summary>
    ''' Removes every listed punctuation character and space and keeps all other characters, so
    ''' "Element-List" becomes "ElementList".
    ''' </summary>
    Private Function GetXMLFriendlyName(ByVal inText As String) As String

        Dim TextLength As Integer
        Dim CValue As String
        Dim tempText As String
        Dim counter As Integer


        TextLength = Len(inText)

        tempText = ""

        For counter = 1 To TextLength
            CValue = Mid(inText, counter, 1)
            Select Case CValue
                Case "&", "<", ">", "+", "-", "/", "\", "%", "^", "!", "@", "#", "*", "=", "~", "`", ",", "_", ".", "?", "[", "]", "{", "}", "|", ":", ";", "'", """", "(", ")", " "
                ' do nothing

                Case Else
                    tempText = tempText & CValue
            End Select
        Next

        GetXMLFriendlyName = tempText

    End Function

    ''' <summary>
    ''' Escapes &amp;, double quote, &lt; and &gt; so that WriteRaw emits well-formed text. For
    ''' example, "a&lt;b &amp; c" becomes "a&amp;lt;b &amp;amp; c".
    ''' </summary>
    Private Function GetXMLFriendlyText(ByVal inText As String) As String

        Dim TextLength As Integer
        Dim CValue As String
        Dim tempText As String
        Dim counter As Integer

        TextLength = Len(inText)

        tempText = ""

        For counter = 1 To TextLength
            CValue = Mid(inText, counter, 1)

            Select Case CValue
                Case "&"
                    tempText = tempText & "&amp;"
                Case """"
                    tempText = tempText & "&quot;"
                Case "<"
                    tempText = tempText & "&lt;"
                Case ">"
                    tempText = tempText & "&gt;"
                Case Else
                    tempText = tempText & CValue

            End Select

        Next

        GetXMLFriendlyText = tempText

    End Function

    ''' <summary>
    ''' Counts distinct warning nodes across all sections. A node counts once no matter how many
    ''' element IDs it holds.
    ''' </summary>
    Public Function GetTotalWarningsInXML() As Integer

        Dim TotalWarnings As Integer = 0

        For counter As Integer = 0 To XMLMainElements.Count - 1
            TotalWarnings += XMLMainElements(counter).ChildNodes.Count
        Next

        GetTotalWarningsInXML = TotalWarnings

    End Function

    Public Class strXMLMainElement

        Public Name As String


        Public Value As String

        ''' <summary>
        ''' Key order here decides the order in which attributes are written. A name that appears
        ''' twice in attNames keeps its last value.
        ''' </summary>
        Public Attributes As Generic.SortedDictionary(Of String, String)

        Public ChildNodes As New Generic.List(Of strXMLChildNode)

        Public Sub New(ByVal n As String, ByVal attNames As Generic.List(Of String), ByVal attVals As Generic.List(Of String), ByVal v As String)

            Name = n


            Attributes = New Generic.SortedDictionary(Of String, String)

            ' If either list is Nothing or the two counts differ, the section is created with no
            ' attributes.
            If attNames IsNot Nothing AndAlso attVals IsNot Nothing AndAlso attNames.Count = attVals.Count Then
                For counter As Integer = 0 To attNames.Count - 1
                    Attributes.Item(attNames(counter)) = attVals(counter)
                Next
            End If

            Value = v

        End Sub

    End Class

    ' Nested class

    Public Class strXMLChildNode
        Public Name As String
        Public nature As String
        Public msg As String
        ''' <summary>
        ''' As a SortedSet, this ignores duplicate IDs and keeps them in ascending order for the
        ''' Element-List text.
        ''' </summary>
        Public RevitElementID As System.Collections.Generic.SortedSet(Of Integer)
        Public Sub New(ByVal n As String, ByVal nt As String, ByVal m As String)
            Name = n
            nature = nt
            msg = m
            RevitElementID = New System.Collections.Generic.SortedSet(Of Integer)
        End Sub
    End Class
End Module
