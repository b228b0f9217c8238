' Proposes a unique name by appending one more than the largest numeric suffix among listed names
' that start with the given name, strips trailing digits from text, and formats decimal feet as
' feet-and-inches text. The functions share no state and need no call order.
#Region "Imports"
Imports Autodesk.Revit.UI
#End Region

Public Module CydeRenStrings

    ''' <summary>
    ''' Returns True only on an exact, case-sensitive trimmed match, but suggests a suffixed name
    ''' whenever any name starts with InName, ignoring case. With "Wall" and list "Wall", "Wall-3",
    ''' the suggestion is "Wall-4".
    ''' </summary>
    Public Function CheckIfNamePresentInList(InName As String, ByRef names As List(Of String), ByRef SuitableNewName As String) As Boolean

        Dim Matched As Boolean = False
        Dim NameBody As String = ""
        Dim NewName As String = ""
        NameBody = Trim(InName)
        Dim LongestTrailingValidNumeric As Double
        Dim HighLevelMatchAt() As Integer
        Dim HigherLevelNumeric() As Double
        Dim HigherLevelMatches As Integer = 0

        Dim i As Integer
        For i = 0 To names.Count - 1
            NewName = Trim(names(i))
            If NameBody = NewName Then Matched = True

            If InStr(NewName, NameBody, CompareMethod.Text) = 1 Then
                HigherLevelMatches = HigherLevelMatches + 1
                ' Both arrays are used from index 1, so index 0 stays empty.
                ReDim Preserve HighLevelMatchAt(HigherLevelMatches)
                ReDim Preserve HigherLevelNumeric(HigherLevelMatches)
                HighLevelMatchAt(HigherLevelMatches) = i
                If Len(NameBody) < Len(NewName) Then
                    ' Val reads only the leading number of the remainder, so "-3" gives 3 after
                    ' Abs and " A" gives 0.
                    HigherLevelNumeric(HigherLevelMatches) = Math.Abs(Val(Mid(NewName, Len(NameBody) + 1, Len(NewName) - Len(NameBody))))
                Else
                    HigherLevelNumeric(HigherLevelMatches) = 0
                End If

                If HigherLevelMatches = 1 Then
                    LongestTrailingValidNumeric = HigherLevelNumeric(HigherLevelMatches)
                Else
                    If LongestTrailingValidNumeric < HigherLevelNumeric(HigherLevelMatches) Then
                        LongestTrailingValidNumeric = HigherLevelNumeric(HigherLevelMatches)
                    End If
                End If
            End If
        Next

        If Matched Or HigherLevelMatches > 0 Then
            ' Trim drops the leading space Str puts before a non-negative number.
            SuitableNewName = NameBody & "-" & Trim(Str(LongestTrailingValidNumeric + 1))
        Else
            SuitableNewName = InName
        End If
        Return Matched
    End Function

    ''' <summary>
    ''' "Room12" gives "Room". All-digit input returns only its first character, and empty input
    ''' returns "Untitled".
    ''' </summary>
    Private Function RemoveEndNumeric(InString As String) As String

        Dim rString As String = ""
        Dim NumericCount As Integer = 0
        If InString = "" Then Return "Untitled"
        Dim Splength As Integer
        Splength = Len(InString)
        Dim j As Integer
        For j = Splength To 1 Step -1
            NumericCount = NumericCount + 1
            If j = 1 Then Return (Mid(InString, 1, 1))
            If IsNumeric(Mid(InString, j, 1)) Then
                Continue For
            Else
                rString = Mid(InString, 1, (Splength - NumericCount) + 1)
                Exit For
            End If
        Next

        If rString = "" Then rString = InString
        Return rString
    End Function

    Public Function ConvertToArchitectUnits(InValueInFt As Double) As String

        Dim InchesDecimal, Inches As Double, Feets As Integer
        Dim InchText As String = ""
        InchesDecimal = 0.0
        Inches = 0
        Feets = 0
        InchText = ""

        Feets = CInt(Fix(InValueInFt))
        InchesDecimal = InValueInFt - Feets
        Inches = InchesDecimal * 12
        Inches = Math.Round(Inches, 2)
        ' Rounding can reach 12 inches, as 5.9999 ft does, which carries into feet as 6' - 0".
        If Math.Abs(Inches) >= 12 Then
            Feets = Feets + Math.Sign(Inches)
            Inches = Inches - 12 * Math.Sign(Inches)
        End If

        InchText = ""
        If Feets <> 0 Then InchText = CStr(Feets) & "' - "
        ' When there are feet, they carry the sign, so -1.5 gives -1' - 6".
        InchText = InchText & CStr(If(Feets <> 0, Math.Abs(Inches), Inches)) & """"

        ' Zero is returned as "0" with no inch mark.
        If Inches = 0 And Feets = 0 Then InchText = "0"
        Return InchText

    End Function

End Module
