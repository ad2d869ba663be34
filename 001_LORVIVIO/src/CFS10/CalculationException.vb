Option Strict On
Option Explicit On

Namespace CFS10
    ''' <summary>
    ''' Error raised by a calculation (no licence, no section, invalid input); its message is the
    ''' text the caller shows.
    ''' </summary>
    Public Class CalculationException
        Inherits Exception

        ''' <summary>
        ''' Creates a new calculation error
        ''' </summary>
        ''' <param name="message">error message</param>
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
