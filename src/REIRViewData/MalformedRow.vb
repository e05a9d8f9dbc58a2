''' <summary>
''' Represents a MalformedRow
''' </summary>
''' <remarks>
''' When a row from the input text file cannot be read as expected, it is flagged as MalformedRow.
''' A Malformed row is identified by the FileProcessor class when the input text file deviates from the expected format.
''' </remarks>
Public Class MalformedRow
    Inherits DataRowBase

    Private _invalidFieldName As String = String.Empty
    Private _columnNumber As Integer = 0
    Private _charNumber As Integer = 0
    Private _errorMessage As String = String.Empty


    ''' <summary>
    ''' invalidFieldIndex and invalidPos mark the column and character position where reading
    ''' failed. They are exposed as ColumnNumber and CharNumber.
    ''' </summary>
    Friend Sub New(ByVal lineNumber As Integer, ByVal isRev3 As Nullable(Of Boolean), _
                   ByVal invalidFieldName As String, ByVal invalidFieldIndex As Integer, _
                   ByVal invalidPos As Integer, ByVal errMsg As String)
        MyBase.New(lineNumber, isRev3)

        _invalidFieldName = invalidFieldName
        _columnNumber = invalidFieldIndex
        _charNumber = invalidPos
        _errorMessage = errMsg
    End Sub

    ''' <summary>
    ''' Shadows hides the base property, so code holding a DataRowBase reference uses the base one.
    ''' Both return the same stored value.
    ''' </summary>
    Public Shadows ReadOnly Property LineNumber() As Integer
        Get
            Return MyBase.LineNumber
        End Get
    End Property

    Public ReadOnly Property ColumnNumber() As Integer
        Get
            Return _columnNumber
        End Get
    End Property

    Public ReadOnly Property CharNumber() As Integer
        Get
            Return _charNumber
        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
    End Property

    ''' <summary>
    ''' Always False, so a malformed row always reports itself as invalid.
    ''' </summary>
    Public Overrides ReadOnly Property IsValid() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
