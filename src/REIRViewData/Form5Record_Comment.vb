''' <summary>
''' Holds one comment row ("C" record type) from a submitted file, with the comment text stripped of
''' null padding and surrounding whitespace at construction. The Comment property carries a
''' warning-level validator that the validation attribute runs by name against this instance. That
''' validator flags any character above code point 127 and reports its position.
''' </summary>
Public Class Form5Record_Comment
    Inherits Form5RecordBase

    Friend Sub New(ByVal parent As SubmittedFile, ByVal lineNumber As Integer, ByVal employeeID As String, ByVal idType As String, ByVal primaryLicense As String, prepDate As String, ByVal comment As String)
        MyBase.New(parent, lineNumber, employeeID, idType, primaryLicense, prepDate)
        _comment = comment.Trim(vbNullChar).Trim()
    End Sub

    Public Overrides ReadOnly Property RecordType() As String
        Get
            Return "C"
        End Get
    End Property

    Private _comment As String = String.Empty
    <Validation.CustomValidator("ValidateComment_ASCII", Validation.ErrorLevel.IsWarning, 6, 43)>
    Public ReadOnly Property Comment() As String
        Get
            Return _comment
        End Get
    End Property
    Private Sub ValidateComment_ASCII(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' ASCII characters only. AscW reads the Unicode code point; Asc would map a letter outside
        ' the ANSI code page to "?" or a negative value and let it pass.
        Dim result As Boolean = Comment.All(Function(c) AscW(c) <= 127)
        If Not result Then
            e.ErrorMessage = ERR_MSG_COMMENT_ASCII
            e.LineNumber = LineNumber
            ' sender is the validating attribute, whose CharNumber was just reset to its default
            ' start position (43 here); adding the index of the first non-ASCII character, e.g. 5,
            ' reports position 48.
            Dim charNum As Integer = sender.CharNumber
            Dim nonAsciiChar As Char = Comment.First(Function(c) AscW(c) > 127)
            If nonAsciiChar <> ControlChars.NullChar Then
                charNum += Comment.IndexOf(nonAsciiChar)
            End If
            e.CharNumber = charNum
            e.IsValid = False
            e.PII = EmployeeID
            e.PII_Type = ID_Type
            Exit Sub
        Else
            e.IsValid = True
        End If
    End Sub

End Class
