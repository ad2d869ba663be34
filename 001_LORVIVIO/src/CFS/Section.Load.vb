Namespace CFS
Partial Friend Class Section
    ''' <summary>
    ''' Loads the section from a section file, or from a library given as "library|section".
    ''' False with strMsg on a bad file. The file is binary, in the library's conventions
    ''' (one-byte-length ANSI strings, little-endian numbers, 1-based Seek positions): the tag
    ''' "SECT", the version (Short), then the fields in the order read below. A missing file
    ''' raises FileNotFoundException, as LoadSection checks.
    ''' </summary>
    Public Function Load(ByVal strFileName As String, ByRef strMsg As String) As Boolean
        Dim NF As Integer = 0
        Dim strPath As String = strFileName
        Dim ind As Integer
        Dim blnFlag As Boolean
        Dim tag As String = Space(4)
        Dim ver As Short
        Dim dt As Double
        Dim b As Byte

        Load = False
        ' Only the text before a '|' is the file; the text after it names a section of that library.
        ind = InStr(strFileName, "|")
        If ind > 0 Then strPath = Left(strFileName, ind - 1)
        If Not IO.File.Exists(strPath) Then Throw New IO.FileNotFoundException("File not found", strPath)

        Initialize()
        Try
            NF = FreeFile()
            FileOpen(NF, strPath, OpenMode.Binary, OpenAccess.Read)
            If ind > 0 Then
                If Not SeekLibrarySection(NF, Mid(strFileName, ind + 1)) Then
                    strMsg = "Section " & Mid(strFileName, ind + 1) & " not found in library"
                    Return False
                End If
            End If

            FileGet(NF, tag, , False)
            FileGet(NF, ver)
            If tag <> "SECT" Then strMsg = "Not a section file" : Return False
            If ver <> 1 Then strMsg = "Unknown section file version " & CStr(ver) : Return False

            'description fields
            ' RevDate is an OLE Automation date (days from 30 Dec 1899).
            FileGet(NF, dt)
            RevDate = Date.FromOADate(dt)
            RevBy = ReadString(NF)
            Description = ReadString(NF)
            Project = ReadString(NF)
            FileGet(NF, AppVer)

            'material
            FileGet(NF, MaterialIndex)
            With Material
                .Name = ReadString(NF)
                For i As Integer = 1 To 5 : FileGet(NF, .Fy(i)) : Next
                For i As Integer = 1 To 5 : FileGet(NF, .Eo(i)) : Next
                For i As Integer = 1 To 5 : FileGet(NF, .N(i)) : Next
                FileGet(NF, .Fu)
                FileGet(NF, .FyMin)
                FileGet(NF, .FuMin)
                FileGet(NF, .FuMax)
            End With
            ' Booleans are one byte each, 0 = False.
            FileGet(NF, b) : ColdWork = (b <> 0)

            'overrides, connections and net section
            FileGet(NF, JOverride)
            FileGet(NF, CwOverride)
            FileGet(NF, ConnSpacing)
            FileGet(NF, NetRatio)

            'Direct Strength values (ratios to the yield load or moment)
            With DSM
                FileGet(NF, b) : .UseDSM = (b <> 0)
                FileGet(NF, b) : .PreQualified = (b <> 0)
                FileGet(NF, .Pcrl) : FileGet(NF, .Pcrd)
                FileGet(NF, .Mcrlxp) : FileGet(NF, .Mcrdxp)
                FileGet(NF, .Mcrlxn) : FileGet(NF, .Mcrdxn)
                FileGet(NF, .Mcrlyp) : FileGet(NF, .Mcrdyp)
                FileGet(NF, .Mcrlyn) : FileGet(NF, .Mcrdyn)
                FileGet(NF, .Vcry) : FileGet(NF, .Vcrx)
            End With

            'parts and their elements
            FileGet(NF, nPart)
            If nPart = 0 Then strMsg = "Section has no parts" : Return False
            ReDim Part(nPart)
            For i As Integer = 0 To nPart
                Part(i) = New Part()
            Next
            For i As Integer = 1 To nPart
                With Part(i)
                    .Name = ReadString(NF)
                    FileGet(NF, .Thickness)
                    FileGet(NF, .DefRad)
                    FileGet(NF, b) : .Closed = (b <> 0)
                    FileGet(NF, b) : .Centerline = (b <> 0)
                    FileGet(NF, .XPosition)
                    FileGet(NF, .YPosition)
                    FileGet(NF, .iXPosition)
                    FileGet(NF, .iYPosition)
                    FileGet(NF, .nElem)
                    If .nElem = 0 Then strMsg = .Name & " has no elements" : Return False
                    For k As Integer = 1 To .nElem
                        FileGet(NF, .Element(k).Len)
                        FileGet(NF, .Element(k).Ang)
                        FileGet(NF, .Element(k).Rad)
                        FileGet(NF, .Element(k).Web)
                        FileGet(NF, .Element(k).K)
                        FileGet(NF, .Element(k).Hole)
                        FileGet(NF, .Element(k).Dist)
                    Next
                End With
            Next

            'Create part geometry, as CreateSection does
            For i As Integer = 1 To nPart
                Part(i).Geometry(blnFlag, strMsg)
                If Len(strMsg) > 0 Then Return False
            Next

            Filename = strFileName
            Saved = True
            Load = True
        Catch ex As Exception
            ' A short file ends here too: FileGet raises EndOfStreamException past the end.
            strMsg = ex.Message
            Load = False
        Finally
            If NF > 0 Then FileClose(NF)
        End Try
    End Function

    ''' <summary>
    ''' Reads the library index (laid out as SectionLibrary reads it) and seeks to the record of the
    ''' named section. Names match as SectionLibrary lists them, so "C8x2" and "C8x2.sct" are one.
    ''' </summary>
    Private Function SeekLibrarySection(ByVal NF As Integer, ByVal strName As String) As Boolean
        Dim NG, nSct As Short
        Dim ptr As Integer
        Dim grpPtr() As Integer
        Dim grpNum() As Short

        For i As Integer = 1 To 5 'company and four address lines
            ReadString(NF)
        Next
        FileGet(NF, NG)
        If NG <= 0 Then Return False
        ReDim grpPtr(NG - 1), grpNum(NG - 1)
        For i As Integer = 0 To NG - 1
            ReadString(NF)
            FileGet(NF, grpPtr(i))
            FileGet(NF, grpNum(i))
        Next
        strName = LibraryName(strName)
        For i As Integer = 0 To NG - 1
            Seek(NF, grpPtr(i))
            For k As Integer = 1 To grpNum(i)
                Dim tmp As String = ReadString(NF)
                FileGet(NF, ptr)
                If LibraryName(tmp) = strName Then
                    Seek(NF, ptr)
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    Private Shared Function LibraryName(ByVal strName As String) As String
        strName = LCase(strName)
        If Right(strName, 4) <> ".sct" And Right(strName, 5) <> ".cfss" Then strName = strName & ".sct"
        Return strName
    End Function

    Private Shared Function ReadString(ByVal NF As Integer) As String
        ' A one-byte length followed by that many characters.
        Dim cleng As Byte
        Dim tmp As String
        FileGet(NF, cleng)
        tmp = Space(cleng)
        FileGet(NF, tmp, , False)
        Return tmp
    End Function
End Class
End Namespace
