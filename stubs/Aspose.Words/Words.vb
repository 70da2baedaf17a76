' Plain stand-in for Aspose.Words, a paid component this project may not use. The licence is
' never granted: SetLicense throws as it does when no licence file is found, so the code behind
' it never converts a document. Document keeps only the members the service calls.
Imports System.Text.RegularExpressions

Namespace Aspose.Words
    Public Class License
        Public Sub SetLicense(ByVal licenseName As String)
            Throw New InvalidOperationException("Cannot find license '" & licenseName & "'.")
        End Sub
    End Class

    Public Class Document
        Public ReadOnly Range As Range

        Public Sub New(ByVal fileName As String)
            Range = New Range(IO.File.ReadAllText(fileName))
        End Sub

        Public Sub SaveToPdf(ByVal fileName As String)
            Throw New NotSupportedException("The Aspose.Words stand-in does not render documents.")
        End Sub
    End Class

    Public Class Range
        Public Property Text As String

        Friend Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        Public Function Replace(ByVal pattern As Regex, ByVal replacement As String) As Integer
            Dim count As Integer = pattern.Matches(Text).Count
            Text = pattern.Replace(Text, replacement)
            Return count
        End Function
    End Class
End Namespace
