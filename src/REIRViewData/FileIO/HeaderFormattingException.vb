' Exception for a header line that cannot be read, carrying a message.
Namespace FileIO
    <Serializable()> _
    Public Class HeaderFormattingException : Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class
End Namespace
