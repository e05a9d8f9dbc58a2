Namespace FileIO
    ''' <summary>
    ''' ReadFile throws this outside GetRecord's Try, so the ApplicationException Catch there never
    ''' converts it into a MalformedRow.
    ''' </summary>
    Public Class RowFormattingException : Inherits ApplicationException

        Private _rowNumber As Integer

        ''' <summary>
        ''' Creates an instance of a new RowFormatting exception
        ''' </summary>
        ''' <param name="message">The message to be associated with the exception</param>
        ''' <param name="rowNumber">The row number (the nth row to be processed by the reader) on which the exception occurred.</param>
        Public Sub New(ByVal message As String, ByVal rowNumber As Integer)
            MyBase.New(message)
            _rowNumber = rowNumber
        End Sub

        ''' <summary>
        ''' The row number (the nth row to be processed by the reader) on which the exception occurred.
        ''' </summary>
        Public ReadOnly Property RowNumber() As Integer
            Get
                Return _rowNumber
            End Get
        End Property

    End Class
End Namespace
