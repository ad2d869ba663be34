Imports System.IO
Imports LORVIVIO.CFS
Imports LORVIVIO.CFS10
Imports Xunit

Public Class SectionFileTests
    <Fact>
    Public Sub LoadsSectionFile()
        Dim path = TempFile(".sct", CeeRecord("Channel"))
        Dim sct As New Section(), msg As String = ""
        Assert.True(sct.Load(path, msg), msg)
        Assert.Equal("Channel", sct.Description)
        Assert.Equal(65.0F, sct.Material.Fu)
        Assert.Equal(0.8F, sct.DSM.Pcrd)
        Assert.Equal(3, sct.Part(1).nElem)
        ' Geometry ran: the web's flat width is its length less the two corners.
        Assert.Equal(8 - 2 * (0.1 + 0.06), sct.Part(1).Element(2).Wid, 3)
        ' What LoadSection does next works on it.
        sct.CalcProperties(msg, False)
        Assert.True(sct.SctProp, msg)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub LoadsSectionFromLibrary()
        Dim path = TempFile(".scl", Library({"C8x2", "C8x2b.cfss"}, {CeeRecord("First"), CeeRecord("Second")}))
        Dim sct As New Section(), msg As String = ""
        Assert.True(sct.Load(path & "|C8x2b.cfss", msg), msg)
        Assert.Equal("Second", sct.Description)
        Assert.False(New Section().Load(path & "|C9", msg))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub LibraryListsGroupsAndSections()
        Dim path = TempFile(".scl", Library({"C8x2", "C8x2b.cfss"}, {CeeRecord("First"), CeeRecord("Second")}))
        Dim lib1 As New SectionLibrary(path)
        Assert.Equal("ACME Steel", lib1.Company)
        Assert.Equal("Studs", lib1.Groups.Single().Name)
        Assert.Equal({"C8x2.sct", "C8x2b.cfss"}, lib1.Groups.Single().Sections)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub MissingFileThrows()
        Assert.Throws(Of FileNotFoundException)(Function() New Section().Load("/nonexistent/x.sct", ""))
    End Sub

    <Fact>
    Public Sub BadFileReturnsMessage()
        Dim path = TempFile(".sct", Text.Encoding.ASCII.GetBytes("not a section"))
        Dim msg As String = ""
        Assert.False(New Section().Load(path, msg))
        Assert.Equal("Not a section file", msg)
        File.Delete(path)
    End Sub
End Class
