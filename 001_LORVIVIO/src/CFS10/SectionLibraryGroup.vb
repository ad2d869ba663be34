' Holds one group read from a section library file; the SectionLibrary constructor fills the
' Friend fields, and callers read only the name and section file names.
Imports System.Runtime.InteropServices
Namespace CFS10
<ComVisible(False)> Public Class SectionLibraryGroup

    Friend fName As String
    Public ReadOnly Property Name() As String
        'Group description
        Get
            Return fName
        End Get
    End Property


    Friend fPointer As Integer

    Friend fNumSections As Int16
    Public ReadOnly Property Sections() As IEnumerable(Of String)
        'list of section files
        Get
            Return fSections
        End Get
    End Property
    Friend fSections() As String


End Class
End Namespace
