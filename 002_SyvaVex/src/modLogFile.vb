''' <summary>
''' Keeps one append-mode text log per command and gathers per-element changes to print at its end.
''' OpenLogFile starts the log at the path set earlier through SetLogFileName or
''' SetLogAndXMLFileNames. WriteLine, AddWarning, LogMove, LogChange and LogDeletedElements write to
''' or record for the file only while it is open. Changes are held in memory, grouped by description
''' and then by element id, and are written as one block when CloseLogFile runs. CloseLogFile then
''' closes the writer and reports the warning count. Warnings are also passed to the XML side
''' through XMLAddChildNode.
''' </summary>
Module modLogFile
    'Logfile handle
    Private LogFileName As String
    Private oWrite2 As System.IO.StreamWriter
    Private TotalWarnings As Long
    Private FileOpened As Boolean
    Private mChanges As SortedDictionary(Of String, SortedDictionary(Of Integer, String))

    Public Function OpenLogFile(ByVal aFilename As String, ByVal importOrExport As String, importFlag As Boolean) As Boolean
        Try
            ' The counter and the flag are reset first, so a failure below leaves the log marked
            ' closed and warning numbers restart at 1.
            TotalWarnings = 0
            FileOpened = False
            ' The path is LogFileName, not aFilename, so a name must already be set. True appends
            ' to an existing log, and UnicodeEncoding writes it as UTF-16.
            oWrite2 = New System.IO.StreamWriter(Trim(LogFileName), True, New System.Text.UnicodeEncoding())
            mChanges = New SortedDictionary(Of String, SortedDictionary(Of Integer, String))
            Dim now As DateTime = DateTime.Now
            ' The colons are escaped so they stay literal whatever the culture's time separator,
            ' giving the form yyyy-MM-dd HH:mm:ss.
            Dim dateStr As String = now.ToString("yyyy-MM-dd HH\:mm\:ss")
            Dim msg As String
            ' This is set before the first WriteLine call because WriteLine writes nothing while
            ' FileOpened is False.
            FileOpened = True
            oWrite2.WriteLine()
            ' Only the name part goes into the header. A full path ending in model.rvt gives File
            ' "model.rvt" followed by importOrExport and the timestamp.
            Dim filename As String = System.IO.Path.GetFileName(aFilename)
            msg = "File """ & filename & """ " & importOrExport & " at " & dateStr
            WriteLine(msg)
            oWrite2.WriteLine()
            If importFlag Then
                msg = "File written by " & AutoDeskModel.originatingProgramName & " version " & AutoDeskModel.originatingProgramVersion
                If AutoDeskModel.SelectedObjectOnly Then msg &= " for selected objects"
                WriteLine(msg)
            End If
            Return (True)
        Catch ex As Exception
            ' After a failure FileOpened stays False, so later logging calls do nothing and
            ' AddWarning falls back to message boxes.
            MsgBox("Error in writing the log file.")
            FileOpened = False
            Return (False)
        End Try
    End Function

    Public Sub CloseLogFile()
        ' This guard makes a second close, or a close after a failed open, do nothing.
        If FileOpened = False Then Exit Sub

        ' Changes are flushed before Close because WriteChanges writes through oWrite2 and
        ' WriteLine, and both need the open writer.
        WriteChanges()

        oWrite2.Close()
        FileOpened = False

        ' The popup comes after the log is closed. Its count comes from the XML side, not from
        ' TotalWarnings.
        ShowWarningMessage()

    End Sub

    Public Sub WriteLine(ByVal InString As String)
        If FileOpened = False Then Exit Sub
        oWrite2.WriteLine(InString)
    End Sub

    Public Sub SetLogFileName(ByVal inString As String)
        LogFileName = inString
    End Sub
    Public Sub AddWarning(ByVal ExMsg As String, ByVal elementIDNo As Integer, ByVal OperationName As String)
        Try
            ' Str gives a leading space that Trim removes. With two earlier warnings, ExMsg "no
            ' host" and OperationName "rotate", the line reads Warning (3) Unable to rotate due
            ' to: no host. An empty ExMsg gives just Warning (3) rotate.
            Dim WarningMsg As String = "Warning (" & Trim(Str(TotalWarnings + 1)) & ") "
            If Not String.IsNullOrEmpty(ExMsg) Then
                WarningMsg &= "Unable to " & OperationName
            Else
                WarningMsg &= OperationName
            End If
            If Not String.IsNullOrEmpty(ExMsg) Then
                WarningMsg &= " due to: " & ExMsg
            End If
            ' Element ids of zero or below are left out of the text.
            If elementIDNo > 0 Then
                WarningMsg &= " while processing element " + elementIDNo.ToString
            End If
            ' With no open log the warning appears only in a message box. It is not counted and
            ' adds no XML node.
            If Not FileOpened Then
                MsgBox(WarningMsg)
                Exit Sub
            End If
            WriteLine(WarningMsg)
            TotalWarnings = TotalWarnings + 1

            ' A warning with an exception text becomes a Message node. A warning without one
            ' becomes an Issue node.
            If Not String.IsNullOrEmpty(ExMsg) Then
                XMLAddChildNode("Message", "Unable to " & OperationName & " due to: " & ExMsg, elementIDNo)
            Else
                XMLAddChildNode("Issue", OperationName, elementIDNo)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub


    Public Sub LogMove(what As String, movedId As Autodesk.Revit.DB.ElementId, displacement As Autodesk.Revit.DB.XYZ)
        Dim changeValue As String = ""
        If displacement IsNot Nothing Then
            ' Any horizontal component over 0.01 ft reports X and Y, plus Z if it also exceeds
            ' 0.01. For example, (0.5, 0, 0.005) gives "by 0.50 ft, 0.00ft".
            If Math.Abs(displacement.X) > 0.01 Or Math.Abs(displacement.Y) > 0.01 Then
                changeValue = String.Format("by {0:F2} ft, {1:F2}ft", displacement.X, displacement.Y)
                If Math.Abs(displacement.Z) > 0.01 Then
                    changeValue += String.Format(", {0:F2}ft", displacement.Z)
                End If
            Else
                ' A purely vertical move reports its direction. For example, (0, 0, -0.3) gives
                ' "down 0.30ft", while moves within 0.01 ft on every axis leave the text empty.
                If displacement.Z > 0.01 Then
                    changeValue = String.Format("up {0:F2}ft", displacement.Z)
                ElseIf displacement.Z < -0.01 Then
                    changeValue = String.Format("down {0:F2}ft", Math.Abs(displacement.Z))
                End If
            End If
        End If
        ' The move is recorded even when displacement is Nothing or too small, with an empty
        ' change text.
        LogChange("Moved " & what, movedId, changeValue)
    End Sub

    Public Sub LogChange(description As String, eId As Autodesk.Revit.DB.ElementId, changeValue As String)
        ' Calls made while the log is closed are dropped.
        If Not FileOpened Or mChanges Is Nothing Then Exit Sub
        If Not mChanges.ContainsKey(description) Then
            mChanges(description) = New SortedDictionary(Of Integer, String)
        End If
        Dim changes As SortedDictionary(Of Integer, String) = mChanges(description)
        ' Logging the same element twice under one description keeps only the last value. Both
        ' levels are sorted, so the output lists descriptions in string order and ids in ascending
        ' order.
        changes(eId.IntegerValue) = changeValue
    End Sub

    Private Sub WriteChanges()
        For Each change In mChanges
            Dim changes As SortedDictionary(Of Integer, String) = change.Value
            Dim changeDescription As String = change.Key
            If changes.Count = 0 Then Continue For

            oWrite2.WriteLine()
            Dim msg As String = changeDescription
            ' A single element gives one line, such as "Moved wall for element 42 up 1.00ft".
            ' Several elements give a header line followed by one "id value" line each.
            If changes.Count = 1 Then
                Dim elementID As Integer = changes.First.Key
                Dim changeValue As String = changes.First.Value
                msg &= " for element " & elementID.ToString & " " & changeValue
                WriteLine(msg)

            Else
                msg &= " for the following elements:"
                WriteLine(msg)
                For Each c In changes
                    Dim elementID As Integer = c.Key
                    Dim changeValue As String = c.Value
                    msg = elementID.ToString & " " & changeValue
                    WriteLine(msg)
                Next
            End If
        Next

    End Sub

    Public Sub LogDeletedElements(nature As String, elementIds As List(Of Autodesk.Revit.DB.ElementId))
        If Not FileOpened Or mChanges Is Nothing Then Exit Sub
        ' An empty or missing list adds no group, so no empty "Deleted" heading appears in the
        ' output.
        If elementIds Is Nothing OrElse elementIds.Count() = 0 Then Exit Sub

        Dim changeDescription As String = "Deleted " & nature
        If Not mChanges.ContainsKey(changeDescription) Then
            mChanges(changeDescription) = New SortedDictionary(Of Integer, String)
        End If
        Dim changes As SortedDictionary(Of Integer, String) = mChanges(changeDescription)
        For Each eId In elementIds
            ' Deleted elements carry an empty value, so each one prints as its id followed by a
            ' space.
            changes(eId.IntegerValue) = ""
        Next
    End Sub

    Public Sub ShowWarningMessage()
        Dim message As String = ""
        ' Zero or a negative count shows no message.
        Dim successcode As Integer = GetTotalWarningsInXML()
        If successcode = 1 Then
            message = "There is a warning." + vbNewLine
        ElseIf successcode > 0 Then
            message = "There are " + Trim(Str(successcode)) + " warnings." + vbNewLine
        End If

        If successcode > 0 Then
            message &= "Please check XML file(" + Trim(XMLFileName) + ") for details."
            MsgBox(message)
        End If
    End Sub

    ''' <summary>
    ''' The log and XML of a command go beside the document (EdbDirectory is its path).
    ''' </summary>
    Friend Sub SetLogAndXMLFileNames(ByVal EdbDirectory As String)
        If EdbDirectory = "" Then
            SetLogFileName(GetThisDLLPath() + "\CydeRen.EXRlog")
            SetXMLFileName(GetThisDLLPath() + "\CydeRen.xml")
        Else
            ' The last four characters are replaced, so "C:\p\model.rvt" yields
            ' "C:\p\model.EXRlog" and "C:\p\model.xml".
            SetLogFileName(Mid(EdbDirectory, 1, Len(EdbDirectory) - 4) & ".EXRlog")
            SetXMLFileName(Mid(EdbDirectory, 1, Len(EdbDirectory) - 4) & ".xml")
        End If
    End Sub

    ''' <summary>How every command ends once its log and XML are open.</summary>
    Friend Sub CloseLogXMLAndLicense()
        ' The log closes first, which includes the warning popup. The XML is then written and
        ' closed, and the license is released last.
        CloseLogFile()
        WriteXMLElements()
        CloseXMLFile()
        ReleaseLicense()
    End Sub
End Module
