' Declares five Friend structures whose only member is a Boolean Dummy field, so that these names
' exist as types in the CFS namespace.
Option Strict On

Namespace CFS

    Friend Structure frmSctPicMaster
        Friend Dummy As Boolean
    End Structure

    Friend Structure frmAnlPicMaster
        Friend Dummy As Boolean
    End Structure

    Friend Structure frmReportMaster
        Friend Dummy As Boolean
    End Structure

    Friend Structure Analysis
        Friend Dummy As Boolean
    End Structure

    Friend Structure LoadCombination
        Friend Dummy As Boolean
    End Structure
End Namespace
