Imports System.Runtime.InteropServices
Namespace CFS10
''' <summary>
''' Reads one section library file, entirely in the constructor, and keeps only its header strings
''' and each group's list of section file names. The class is not visible to COM.
''' </summary>
<ComVisible(False)> Public Class SectionLibrary


    'class for reading library file from disk

    Public Sub New(ByVal Filename As String)
        'constructor

        Dim NF As Integer

        ' The extension is checked before existence. A wrongly named file raises error 52 even if
        ' it is also missing, and only a correctly named file reaches the error 53 check.
        If LCase(Right(Filename, 4)) <> ".scl" And LCase(Right(Filename, 5)) <> ".cfsl" Then Err.Raise(52)
        If Not IO.File.Exists(Filename) Then Err.Raise(53)

        NF = FreeFile()
        FileOpen(NF, Filename, OpenMode.Binary, OpenAccess.Read)
        Try
        Me._Filename = Filename

        'read header block

        'Lib company
        Dim cleng As Byte
        ' Every string in the file is a one-byte length followed by that many characters, so no
        ' stored string exceeds 255. The Space buffer sets how many characters FileGet reads.
        FileGet(NF, cleng)
        Me._Company = Space(cleng)
        FileGet(NF, Me._Company, , False)

        'company address (4 lines)
        FileGet(NF, cleng)
        Me._Address1 = Space(cleng)
        FileGet(NF, Me._Address1, , False)
        FileGet(NF, cleng)
        Me._Address2 = Space(cleng)
        FileGet(NF, Me._Address2, , False)
        FileGet(NF, cleng)
        Me._Address3 = Space(cleng)
        FileGet(NF, Me._Address3, , False)
        FileGet(NF, cleng)
        Me._Address4 = Space(cleng)
        FileGet(NF, Me._Address4, , False)

        'Number of groups
        Dim NG As Short
        FileGet(NF, NG)

        ' With zero groups this gives an empty array, and both loops below are skipped.
        ReDim Me._Groups(NG - 1)

        Dim tmp As String
        ' Receives each section's pointer. It must still be read to step over it to the next
        ' section record, but its value is dropped.
        Dim SLast As Integer

        ' Group headers lie one after another. They are all read here first because the next loop
        ' seeks away to each group's pointer.
        For i As Integer = 0 To NG - 1
            'loop 1: create group objects and load name and pointer
            Me._Groups(i) = New SectionLibraryGroup
            'Group name
            FileGet(NF, cleng)
            tmp = Space(cleng)
            FileGet(NF, tmp, , False)
            Me._Groups(i).fName = tmp
            'Group pointer
            FileGet(NF, Me._Groups(i).fPointer)
            'Number of sections
            FileGet(NF, Me._Groups(i).fNumSections)
        Next

        'loop through groups to get sections
        For i As Integer = 0 To NG - 1
            'go to group pointer
            Seek(NF, Me._Groups(i).fPointer)

            'rescale array of references
            ReDim Me._Groups(i).fSections(Me._Groups(i).fNumSections - 1)

            'read section description and filename
            For i1 As Integer = 0 To Me._Groups(i).fNumSections - 1
                'Section name
                FileGet(NF, cleng)
                tmp = Space(cleng)
                FileGet(NF, tmp, , False)
                ' A name ending in neither .sct nor .cfss gets .sct appended. For example, a
                ' stored name of "C8x2" becomes "C8x2.sct".
                If (LCase(Right(tmp, 4)) <> ".sct" And LCase(Right(tmp, 5)) <> ".cfss") Then tmp = tmp & ".sct"
                Me._Groups(i).fSections(i1) = tmp

                'pointer to section (not used here)
                FileGet(NF, SLast)
            Next

        Next

        Finally
        ' Reached whether or not every read succeeds.
        FileClose(NF)
        End Try

    End Sub

    'Header block properties

    Private _Filename As String
    Public ReadOnly Property Filename() As String
        'filename
        Get
            Return Me._Filename
        End Get
    End Property

    Private _Company As String
    Public ReadOnly Property Company() As String
        'definition of company
        Get
            Return Me._Company
        End Get
    End Property

    Private _Address1 As String
    Public ReadOnly Property Address1() As String
        'definition of compay address 1
        Get
            Return Me._Address1
        End Get
    End Property

    Private _Address2 As String
    Public ReadOnly Property Address2() As String
        'definition of compay address 2
        Get
            Return Me._Address2
        End Get
    End Property

    Private _Address3 As String
    Public ReadOnly Property Address3() As String
        'definition of compay address 3
        Get
            Return Me._Address3
        End Get
    End Property

    Private _Address4 As String
    Public ReadOnly Property Address4() As String
        'definition of compay address 4
        Get
            Return Me._Address4
        End Get
    End Property

    Private _Groups() As SectionLibraryGroup
    Public ReadOnly Property Groups() As IEnumerable(Of SectionLibraryGroup)
        'definition of library groups
        Get
            Return Me._Groups
        End Get
    End Property

End Class
End Namespace
