' Reads count-prefixed collections of Guids, strings and integers from a file opened by number
' with FileGet. It then translates Guid-keyed data into string- or integer-keyed collections
' through lookup dictionaries, and defines value structures that turn stored coordinates, codes
' and flags into Revit XYZ points, line types, end releases and wall tests. The Read methods share
' one stream position, so they must be called in the same order the file was written. Each
' collection starts with an Integer count, every string goes through ReadAutodeskModelString, and
' results are written into collections the caller supplies. Several structure properties branch on
' EXRFileVersionNumber, so that value must match the file before those properties are read.
Imports Autodesk.Revit.DB
Imports CydeRenGeom

Partial Module modVer3
#Region "Read Collections"
    ''' <summary>
    ''' Flattens every value list into one sorted set, so a Guid that appears under several keys is
    ''' stored once; the keys themselves are dropped, and an empty dictionary gives an empty set.
    ''' </summary>
    Private Function SetMeshedReplacementGuids(meshedObjects As SortedDictionary(Of Guid, List(Of Guid))) As SortedSet(Of Guid)
        Dim answer As New SortedSet(Of Guid)
        For Each pair As KeyValuePair(Of Guid, List(Of Guid)) In meshedObjects
            answer.UnionWith(pair.Value)
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Does the same flattening as SetMeshedReplacementGuids, but for lists of strings.
    ''' </summary>
    Private Function SetMeshedReplacementGuidStrings(meshedObjects As SortedDictionary(Of Guid, List(Of String))) As SortedSet(Of String)
        Dim answer As New SortedSet(Of String)
        For Each pair As KeyValuePair(Of Guid, List(Of String)) In meshedObjects
            answer.UnionWith(pair.Value)
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Reads an Integer count followed by that many pairs of strings, key first; a later pair with
    ''' the same Guid overwrites the earlier value.
    ''' </summary>
    Private Sub ReadGuidStringDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, String))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Dim word As String = ReadAutodeskModelString(Fn)
            ' Both strings are consumed before parsing, so a key that is not a valid Guid drops
            ' only that pair and the next pair still starts at the right position.
            Try
                Dim aguid As Guid = New Guid(guidString)
                answer(aguid) = word
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Each entry is a Guid string followed by a raw Integer; the Integer is read before parsing,
    ''' so a bad key never shifts the stream.
    ''' </summary>
    Private Sub ReadGuidIntDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, Integer))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Dim value As Integer
            FileGet(Fn, value)
            Try
                Dim aguid As Guid = New Guid(guidString)
                answer(aguid) = value
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Appends parsed Guids in file order and keeps duplicates and any items already in answer.
    ''' Entries that fail to parse are skipped, but their bytes are still consumed.
    ''' </summary>
    Private Sub ReadGuidsList(ByVal Fn As Integer, ByVal answer As List(Of Guid))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidstring As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(New Guid(guidstring))
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Appends strings in file order with no parsing, so every entry is added, including empty
    ''' ones.
    ''' </summary>
    Private Sub ReadStringsList(ByVal Fn As Integer, ByVal answer As List(Of String))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim aString As String = ReadAutodeskModelString(Fn)
            answer.Add(aString)
        Next
    End Sub
    ''' <summary>
    ''' Works like ReadGuidsList but writes into a set, so repeated Guids are stored once and come
    ''' back in Guid sort order.
    ''' </summary>
    Private Sub ReadGuidSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of Guid))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidstring As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(New Guid(guidstring))
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Each item is a raw Integer rather than a string, and duplicate values collapse in the set.
    ''' </summary>
    Private Sub ReadIntSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of Integer))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim anInt As Integer = 0
            FileGet(Fn, anInt)
            answer.Add(anInt)
        Next
    End Sub
    ''' <summary>
    ''' Empty strings are stored too, because ReadAutodeskModelString returns an empty string for a
    ''' zero or negative length.
    ''' </summary>
    Private Sub ReadStringSortedSet(ByVal Fn As Integer, ByVal answer As SortedSet(Of String))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim t As String = ReadAutodeskModelString(Fn)
            Try
                answer.Add(t)
            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Each entry is a key string followed by a complete nested list in ReadGuidsList format (a
    ''' count plus Guid strings). Example: key K, count 2, G1, G2 gives answer(K) = {G1, G2}; a
    ''' repeated key replaces the earlier list.
    ''' </summary>
    Private Sub ReadGuidToGuidsSortedDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, List(Of Guid)))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                Dim newguids As New List(Of Guid)
                ' The nested list is read before the key is parsed, so an invalid key still
                ' consumes its list and the following entry stays aligned.
                ReadGuidsList(Fn, newguids)
                Dim linkedGuid As Guid = New Guid(guidString)
                answer(linkedGuid) = newguids
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Uses the same layout as ReadGuidToGuidsSortedDictionary, but the nested list is kept as raw
    ''' strings through ReadStringsList.
    ''' </summary>
    Private Sub ReadGuidToStringsSortedDictionary(ByVal Fn As Integer, ByVal answer As SortedDictionary(Of Guid, List(Of String)))
        Dim NumberItems As Integer = 0
        FileGet(Fn, NumberItems)
        For i As Integer = 1 To NumberItems
            Dim guidString As String = ReadAutodeskModelString(Fn)
            Try
                Dim newguidStrings As New List(Of String)
                ReadStringsList(Fn, newguidStrings)
                Dim linkedGuid As Guid = New Guid(guidString)
                answer(linkedGuid) = newguidStrings
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Reads a string from an Fn file constructed by an ETABS model
    ''' </summary>
    Private Function ReadAutodeskModelString(ByVal Fn As Integer) As String
        ' Each string is stored as an Integer character count followed by the characters; a count
        ' of zero or less yields an empty string and reads nothing more.
        Dim answer As String = ""
        Dim n As Integer
        FileGet(Fn, n)
        If n > 0 Then
            ' When no length descriptor is requested, FileGet reads as many characters as the
            ' receiving string already holds, so the buffer is pre-sized to n spaces. With n = 5,
            ' exactly five characters are read.
            answer = New String(" "c, n)
            FileGet(Fn, answer, , False)
        End If
        Return answer
    End Function
#End Region
#Region "Convert ETABS collections into Revit collections"
    ''' <summary>
    ''' Maps each Guid through dict and keeps only those that have an entry. Unmapped Guids are
    ''' dropped silently, and two Guids that map to the same string give one result.
    ''' </summary>
    Private Function ConvertETABSGuidsToUniqueIds(ByVal etabsGuids As SortedSet(Of Guid), ByVal dict As SortedDictionary(Of Guid, String)) As SortedSet(Of String)
        Dim answer As New SortedSet(Of String)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then
                answer.Add(dict(etabsGuid))
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' List version of the mapping: the output keeps input order and duplicates, and it is shorter
    ''' than the input by the number of unmapped Guids.
    ''' </summary>
    Private Function ConvertETABSGuidsListToUniqueIds(ByVal etabsGuids As List(Of Guid), ByVal dict As SortedDictionary(Of Guid, String)) As List(Of String)
        Dim answer As New List(Of String)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then
                answer.Add(dict(etabsGuid))
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Re-keys the dictionary by the mapped string and skips unmapped keys. When two Guids map to
    ''' the same string, the one later in Guid order wins. The value lists are the same List
    ''' instances as in the input, so changing one changes both.
    ''' </summary>
    Private Function ConvertETABSGuidsToListOfUniqueIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of Guid)), ByVal dict As SortedDictionary(Of Guid, String)) As SortedDictionary(Of String, List(Of Guid))
        Dim answer As New SortedDictionary(Of String, List(Of Guid))
        For Each pair As KeyValuePair(Of Guid, List(Of Guid)) In etabsGuids
            If dict.ContainsKey(pair.Key) Then
                answer(dict(pair.Key)) = pair.Value
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Uses the same re-keying as ConvertETABSGuidsToListOfUniqueIdsDict, with string value lists
    ''' that are likewise shared with the input.
    ''' </summary>
    Private Function ConvertETABSGuidStringsToListOfUniqueIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of String)), ByVal dict As SortedDictionary(Of Guid, String)) As SortedDictionary(Of String, List(Of String))
        Dim answer As New SortedDictionary(Of String, List(Of String))
        For Each pair As KeyValuePair(Of Guid, List(Of String)) In etabsGuids
            If dict.ContainsKey(pair.Key) Then
                answer(dict(pair.Key)) = pair.Value
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Integer counterpart of ConvertETABSGuidsToUniqueIds: unmapped Guids are dropped and equal
    ''' integers collapse into one.
    ''' </summary>
    Private Function ConvertETABSGuidsToIds(ByVal etabsGuids As SortedSet(Of Guid), ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedSet(Of Integer)
        Dim answer As New SortedSet(Of Integer)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then
                answer.Add(dict(etabsGuid))
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Keeps the order and duplicates of the input list, skipping Guids that are absent from dict.
    ''' </summary>
    Private Function ConvertETABSGuidsListToIds(ByVal etabsGuids As List(Of Guid), ByVal dict As SortedDictionary(Of Guid, Integer)) As List(Of Integer)
        Dim answer As New List(Of Integer)
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then
                answer.Add(dict(etabsGuid))
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Re-keys by integer id and skips unmapped keys; a later key in Guid order overwrites an
    ''' earlier one that has the same id.
    ''' </summary>
    Private Function ConvertETABSGuidsToListOfIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of Guid)), ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedDictionary(Of Integer, List(Of Guid))
        Dim answer As New SortedDictionary(Of Integer, List(Of Guid))
        For Each pair As KeyValuePair(Of Guid, List(Of Guid)) In etabsGuids
            If dict.ContainsKey(pair.Key) Then
                answer(dict(pair.Key)) = pair.Value
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Integer-keyed counterpart for string value lists, following the same skipping and overwrite
    ''' rules.
    ''' </summary>
    Private Function ConvertETABSGuidStringsToListOfIdsDict(ByVal etabsGuids As SortedDictionary(Of Guid, List(Of String)), ByVal dict As SortedDictionary(Of Guid, Integer)) As SortedDictionary(Of Integer, List(Of String))
        Dim answer As New SortedDictionary(Of Integer, List(Of String))
        For Each pair As KeyValuePair(Of Guid, List(Of String)) In etabsGuids
            If dict.ContainsKey(pair.Key) Then
                answer(dict(pair.Key)) = pair.Value
            End If
        Next
        Return answer
    End Function
    ''' <summary>
    ''' Adds mapped values into the caller's set instead of returning a new one, so repeated calls
    ''' accumulate results from several Guid sets.
    ''' </summary>
    Private Sub ConvertMoreETABSGuidsToUniqueIds(ByVal etabsGuids As SortedSet(Of Guid), ByVal dict As SortedDictionary(Of Guid, String), answer As SortedSet(Of String))
        For Each etabsGuid As Guid In etabsGuids
            If dict.ContainsKey(etabsGuid) Then
                answer.Add(dict(etabsGuid))
            End If
        Next
    End Sub
#End Region

    Structure rvtRigidLink
        Public x1 As Double
        Public x2 As Double
        Public y1 As Double
        Public y2 As Double
        Public z1 As Double
        Public z2 As Double
        Public alive As Boolean
        ReadOnly Property Offset() As XYZ
            Get
                ' Gives the vector from (x1,y1,z1) to (x2,y2,z2), which rvtLines adds to its node
                ' points. Example: x1=0 and x2=0.5, with equal y and z, gives (0.5, 0, 0).
                Return New XYZ(Me.x2 - Me.x1, Me.y2 - Me.y1, Me.z2 - Me.z1)
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Describes an arc by its center, radius, start, end and a normal; the private XVector,
    ''' YVector and EndAngle properties build a local frame in the arc plane to derive the sweep and
    ''' its midpoint.
    ''' </summary>
    Structure rvtArcs
        Public ID As Integer
        Public Name As String
        Public radius As Double
        Public centerX As Double
        Public centerY As Double
        Public centerZ As Double
        Public startPtX As Double
        Public startPtY As Double
        Public startPtZ As Double
        Public endPtX As Double
        Public endPtY As Double
        Public endPtZ As Double
        Public WallIDNo As Integer
        Public ClockWise As Boolean
        Public normalX As Double
        Public normalY As Double
        Public normalZ As Double
        ReadOnly Property StartPoint() As XYZ
            Get
                Return New XYZ(Me.startPtX, Me.startPtY, Me.startPtZ)
            End Get
        End Property
        ReadOnly Property EndPoint() As XYZ
            Get
                Return New XYZ(Me.endPtX, Me.endPtY, Me.endPtZ)
            End Get
        End Property
        ReadOnly Property CenterPoint() As XYZ
            Get
                Return New XYZ(Me.centerX, Me.centerY, Me.centerZ)
            End Get
        End Property
        Public ReadOnly Property IntermediatePoint() As XYZ
            Get
                Dim pt As XYZ
                Dim midAngle As Double
                pt = Me.CenterPoint
                midAngle = 0.5 * Me.IncludedAngle
                ' Gives the point halfway through the sweep: the center plus radius along the
                ' mid-sweep direction in the local frame. Example: center at the origin, radius 2,
                ' start (2,0,0), normal +Z, end (0,-2,0). EndAngle is -π/2, IncludedAngle is 3π/2
                ' and midAngle is 3π/4, giving about (-1.414, 1.414, 0). The stored radius is
                ' used, not the distance to the start.
                Return pt + Me.radius * (Math.Cos(midAngle) * Me.XVector + Math.Sin(midAngle) * Me.YVector)
            End Get
        End Property
        ''' <summary>
        ''' Returns the Revit normal for the arc, reversed when the ClockWise flag is set.
        ''' </summary>
        ''' <remarks></remarks>
        ReadOnly Property NormalVector() As XYZ
            Get
                Dim answer As XYZ
                answer = New XYZ(Me.normalX, Me.normalY, Me.normalZ)
                ' Flipping the normal also flips YVector, which reverses the direction the sweep
                ' is measured in, so the same start and end give the complementary arc.
                If Me.ClockWise Then
                    answer = answer.Multiply(-1)
                End If
                answer = answer.Normalize
                Return answer
            End Get
        End Property
        ''' <summary>
        ''' Unit vector from the center toward the start point, so the start always sits at angle
        ''' zero.
        ''' </summary>
        Private ReadOnly Property XVector() As XYZ
            Get
                Dim answer As XYZ = Me.StartPoint - Me.CenterPoint
                answer = answer.Normalize()
                Return answer
            End Get
        End Property
        Private ReadOnly Property YVector() As XYZ
            Get
                ' The normal crossed with XVector gives the in-plane axis at +90 degrees from the
                ' start, following the right-hand rule about the possibly reversed normal.
                Return Me.NormalVector.CrossProduct(Me.XVector)
            End Get
        End Property
        Friend Function GetRadius(ByVal lengthFactor As Double) As Double
            ' Example: a radius of 10 with lengthFactor 2 gives 20; the stored radius is
            ' unchanged.
            Return Me.radius * lengthFactor
        End Function
        Private ReadOnly Property EndAngle() As Double
            Get
                Dim v As XYZ = Me.EndPoint - Me.CenterPoint
                Dim x As Double = Me.XVector.DotProduct(v)
                Dim y As Double = Me.YVector.DotProduct(v)
                ' Atan2 returns the end angle in (-π, π], measured from the start direction.
                Return Math.Atan2(y, x)
            End Get
        End Property
        Private ReadOnly Property IncludedAngle() As Double
            Get
                Dim theta As Double = Me.EndAngle
                ' Negative angles are wrapped by adding 2π, so the sweep lies in [0, 2π); an end
                ' point equal to the start gives 0.
                If theta < 0 Then
                    theta += 2 * Math.PI
                End If
                Return theta
            End Get
        End Property
    End Structure

    Structure rvtLines
        Public GUIDS As StrGUIDS
        Public ID As Integer
        Public Name As String
        Public x1 As Double
        Public x2 As Double
        Public y1 As Double
        Public Y2 As Double
        Public z1 As Double
        Public z2 As Double
        Public OrientationAngle As Double
        Public IR() As Integer
        Public NumberAutoSections As Integer
        Public AutoSectionNames() As String
        Public Section As rvtSection
        Public AutoSections() As rvtSection
        Public RigidLinkI As rvtRigidLink
        Public RigidLinkJ As rvtRigidLink
        Public CamberSize As Double
        Public NumberOfstuds As Double
        Public MaximumShearI As Double
        Public MaximumShearJ As Double
        Public MatNo As Integer
        Public ReadOnly Property LineType() As Integer
            Get
                Dim answer As Integer
                If EXRFileVersionNumber >= 5 Then
                    ' From version 5 on, IR(0) packs the arc number in the hundreds and the line
                    ' type in the remainder, so IR(0)=203 gives type 3.
                    answer = Me.IR(0) Mod 100
                    If Me.ArcNo > 0 Then
                        ' For arcs, the packed type is replaced by the type derived from the end
                        ' coordinates.
                        answer = CheckLineType(Me.x1, Me.y1, Me.z1, Me.x2, Me.Y2, Me.z2)
                    End If
                    ' A type-1 line with a Round Bar section (compared case-insensitively) becomes
                    ' type 3. A Plate section (compared case-sensitively) becomes type 3 whatever
                    ' the earlier value was.
                    If (answer = 1 AndAlso String.Compare(Section.Type, "Round Bar", True) = 0) Or String.Compare(Section.Type, "Plate") = 0 Then
                        answer = 3
                    End If
                    Return answer
                Else
                    ' Before version 5, IR(0) is not decoded and the type comes from the geometry
                    ' alone.
                    Return CheckLineType(Me.x1, Me.y1, Me.z1, Me.x2, Me.Y2, Me.z2)
                End If
            End Get
        End Property
        ReadOnly Property ArcNo() As Integer
            Get
                If EXRFileVersionNumber >= 5 Then
                    ' Uses integer division, so IR(0)=203 gives 2 and values below 100 give 0.
                    Return Me.IR(0) \ 100
                Else
                    Return 0
                End If
            End Get
        End Property
        ReadOnly Property NodePoint1_2D() As XYZ
            Get
                Dim pt As New XYZ(x1, y1, 0)
                Return pt
            End Get
        End Property
        ReadOnly Property NodePoint1() As XYZ
            Get
                Dim pt As New XYZ(x1, y1, z1)
                Return pt
            End Get
        End Property
        ReadOnly Property NodePoint2() As XYZ
            Get
                Dim pt As New XYZ(x2, Y2, z2)
                Return pt
            End Get
        End Property
        ReadOnly Property OffsetPoint1() As XYZ
            Get
                ' Shifts the node point by the full 3D offset of the I-end rigid link.
                Return Me.NodePoint1.Add(Me.RigidLinkI.Offset)
            End Get
        End Property
        ReadOnly Property OffsetPoint2() As XYZ
            Get
                Return Me.NodePoint2.Add(Me.RigidLinkJ.Offset)
            End Get
        End Property
        ReadOnly Property PlanOffsetPoint1() As XYZ
            Get
                ' Applies only the horizontal part of the rigid link offset and keeps the node's
                ' elevation. Example: node (1,1,3) with offset (0.5,0,0.2) gives (1.5,1,3).
                Dim pt As XYZ = Me.NodePoint1
                Dim offset As XYZ
                offset = Me.RigidLinkI.Offset
                Return pt.Add(New XYZ(offset.X, offset.Y, 0))
            End Get
        End Property
        ReadOnly Property PlanOffsetPoint2() As XYZ
            Get
                Dim pt As XYZ = Me.NodePoint2
                Dim offset As XYZ
                offset = Me.RigidLinkJ.Offset
                Return pt.Add(New XYZ(offset.X, offset.Y, 0))
            End Get
        End Property
        Public ReadOnly Property StartReleases() As List(Of Integer)
            Get
                ' Release codes sit in IR(1..6), or in IR(0..5) for version 4. Code 1 releases
                ' only the start, 2 only the end, 3 both, and any other code neither; this
                ' property returns 1 for codes 1 and 3, always in six entries.
                Dim answer As New List(Of Integer)(6)
                For i As Integer = 1 To 6
                    Dim indx As Integer = If(EXRFileVersionNumber = 4, i - 1, i)
                    Select Case Me.IR(indx)
                        Case 1
                            answer.Add(1)
                        Case 2
                            answer.Add(0)
                        Case 3
                            answer.Add(1)
                        Case Else
                            answer.Add(0)
                    End Select
                Next
                Return answer
            End Get
        End Property
        Public ReadOnly Property EndReleases() As List(Of Integer)
            Get
                ' Mirror of StartReleases that returns 1 for codes 2 and 3. Example: codes
                ' 1,2,3,0,0,0 give end releases 0,1,1,0,0,0.
                Dim answer As New List(Of Integer)(6)
                For i As Integer = 1 To 6
                    Dim indx As Integer = If(EXRFileVersionNumber = 4, i - 1, i)
                    Select Case Me.IR(indx)
                        Case 1
                            answer.Add(0)
                        Case 2
                            answer.Add(1)
                        Case 3
                            answer.Add(1)
                        Case Else
                            answer.Add(0)
                    End Select
                Next
                Return answer
            End Get
        End Property
        ''' <summary>
        ''' Classifies a line by geometry with a 0.01 tolerance per coordinate: equal z gives 2, the
        ''' same x and y with different z gives 1, and anything else gives 3. Example:
        ''' (0,0,0)-(0,0,3) is 1, (0,0,0)-(4,0,0) is 2 and (0,0,0)-(4,0,3) is 3. Because z is tested
        ''' first, a zero-length line is 2.
        ''' </summary>
        Public Shared Function CheckLineType(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As Integer
            Dim LT As Integer = 0
            If Math.Abs(z1 - z2) < 0.01 Then
                LT = 2
            Else
                If Math.Abs(x1 - x2) < 0.01 And Math.Abs(y1 - y2) < 0.01 Then
                    LT = 1
                Else
                    LT = 3
                End If
            End If
            Return LT
        End Function
    End Structure

    Partial Structure rvtWalls
        Public GUIDS As StrGUIDS
        Public ID As Integer
        Public Name As String
        Public NumberPoints As Integer
        Public X() As Double
        Public y() As Double
        Public z() As Double
        Public Thickness As Double
        Public Section As rvtSection
        Public NumberAreas As Integer
        Public Areas() As rvtPlaneArea
        Public isFooting As Boolean
        Public MatNo As Integer
        Public IsOpening As Byte
        Public ReadOnly Property isOpeningProp() As Boolean
            Get
                ' Versions 3 and 4 mark openings by an ID of 9999 or -9999, while other versions
                ' use the IsOpening byte.
                If EXRFileVersionNumber = 3 Or EXRFileVersionNumber = 4 Then
                    Return (Math.Abs(Me.ID) = 9999)
                End If
                Return Me.IsOpening <> 0
            End Get
        End Property
        ReadOnly Property HasFirstArea() As Integer
            Get
                Dim answer As Integer
                ' FirstArea reads Areas(1), so a first area exists only when the array holds at
                ' least two elements.
                If Me.Areas Is Nothing OrElse Me.Areas.Length < 2 Then
                    answer = 0
                Else
                    answer = 1
                End If
                ' Returns -1 or 0; callers that test it as a Boolean, as FirstArea and isArcWall
                ' do, get True for -1 and False for 0.
                Return -answer
            End Get
        End Property

        ReadOnly Property FirstArea() As rvtPlaneArea
            Get
                If Me.HasFirstArea Then
                    Return Me.Areas(1)
                End If
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property isArcWall() As Boolean
            Get
                If Not Me.HasFirstArea Then
                    Return False
                End If
                Dim pa As rvtPlaneArea
                pa = Me.FirstArea
                ' arcNo is indexed from 1 to NumberPoints, so it needs at least NumberPoints+1
                ' items; a shorter array gives False instead of an index error.
                If pa.arcNo.Count < (pa.NumberPoints + 1) Then
                    Return False
                End If
                Dim k As Integer = 0
                For i As Integer = 1 To pa.NumberPoints
                    If pa.arcNo(i) > 0 Then
                        k += 1
                    End If
                Next
                ' Exactly two points with a positive arc number make an arc wall. Example:
                ' arcNo(1..4) = 0,3,3,0 gives k=2 and True, while one or three such points give
                ' False.
                Return k = 2
            End Get
        End Property
        Public ReadOnly Property isRectangularWall() As Boolean
            Get
                If Me.NumberPoints <> 4 Then
                    Return False
                End If
                If Me.elevations.Count <> 2 Then
                    Return False
                End If
                If Me.isArcWall Then
                    Return False
                End If
                ' The corners go into a set ordered by cPoint2dCompare, so points that the
                ' comparer treats as equal count once. After four points, two elevations and no
                ' arc have been required, the wall is rectangular only when exactly two distinct
                ' points remain.
                Dim pts As New SortedSet(Of XYZ)(New cPoint2dCompare)
                For Each pt As XYZ In Me.corners
                    pts.Add(pt)
                Next
                Return pts.Count = 2
            End Get
        End Property

    End Structure

End Module
