Imports REIRView.Data.Validation

Imports System.Text
Imports System.IO

Namespace FileIO
    ''' <summary>
    ''' Writes output for the Errors and Warnings Report
    ''' </summary>
    <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()> _
    Public NotInheritable Class ErrorFileWriter

        ''' <summary>
        ''' Only shared members; never instantiated.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Outputs Errors and Warnings Report
        ''' </summary>
        ''' <param name="submitted">SubmittedFile object to read in</param>
        ''' <param name="filePath">Full local file path of output file to create</param>
        Public Shared Sub WriteErrorFile(submitted As SubmittedFile, filePath As String, showRedactedPII As Boolean)

            'accumulate output lines into a string buffer
            Dim sb As New StringBuilder

            'get the header information
            Utility.GetHeaderInfo(submitted.Header, sb)


            'Get information about number of errors and warnings
            Utility.GetErrorCountInfo(submitted, sb)

            'Create validation message elements, then sort prior to adding to output
            Dim messages As New List(Of Tuple(Of Integer, String))

            'Add validation error/warning records to list
            For Each ValidationError In submitted.ErrorsForEntity
                ' File-level messages are added before record-level ones.
                messages.Add(New Tuple(Of Integer, String)(ValidationError.LineNumber, GetErrorInfo(ValidationError, showRedactedPII)))
            Next

            For Each rec In submitted.Form5Records
                For Each ValidationError In rec.ErrorsForEntity
                    ' Each record's messages keep their own line numbers for the sort below.
                    messages.Add(New Tuple(Of Integer, String)(ValidationError.LineNumber, GetErrorInfo(ValidationError, showRedactedPII)))
                Next
            Next

            'If there are no messages, then indicate as much
            If messages.Count = 0 AndAlso submitted.MalformedRows.Count = 0 Then
                ' Printed only when there are neither validation messages nor malformed rows.
                sb.AppendLine(NO_ERRORS_FOUND)
            Else
                'Add error information to output from messages, by line number

                If messages.Count > 0 Then
                    ' LINQ Order By is stable, so messages on the same line keep insertion order,
                    ' with file-level messages ahead of record-level ones.
                    For Each msg In (From t In messages Order By t.Item1)
                        sb.AppendLine(msg.Item2)
                    Next
                End If

                If submitted.MalformedRows.Count > 0 Then
                    ' Malformed rows are reported only as a count, after the sorted messages.
                    Dim notation As String = String.Format("REIRView was unable to read {0} lines because of improper formatting.", submitted.MalformedRows.Count.ToString)
                    sb.AppendLine(notation)
                End If
            End If

            'write the file out
            Using sw As StreamWriter = New StreamWriter(filePath)
                sw.Write(sb.ToString())
            End Using

        End Sub

        ''' <summary>
        ''' Gets formatted error text based on validationError passed in
        ''' </summary>
        ''' <param name="validator">Validator to create error text for</param>
        ''' <returns>Error text that indicates loction and description of error</returns>
        Private Shared Function GetErrorInfo(validator As CustomValidatorAttribute, showRedactedPII As Boolean) As String

            ' The level's description, upper-cased, leads each output line.
            Dim lvl As String = Utility.GetDescription(validator.ErrorLevel).ToUpper()
            Dim line As String = String.Format("Line={0}", validator.LineNumber)
            Dim col As String = String.Format("Col={0}", validator.ColumnNumber)
            Dim chr As String = String.Format("Char={0}", validator.CharNumber)
            Dim firstname As String = String.Format("FName={0}", validator.FirstName)
            Dim lastname As String = String.Format("LName={0}", validator.LastName)
            ' The ID is shortened unless showRedactedPII is True; names are written as held.
            Dim pii As String = String.Format("ID={0}", RedactPII(validator.PII, showRedactedPII))
            Dim pii_Type As String = String.Format("ID_TYPE={0}", validator.PII_Type)

            ' Field order is fixed: level, line, column, char, ID, ID type, names, then message.
            Dim errorText As String = String.Format("{0}: {1} {2} {3} {4} {5} {6} {7}: {8}", _
                                lvl, line, col, chr, pii, pii_Type, firstname, lastname, validator.ErrorMessage)
            Return errorText
        End Function

        Private Shared Function RedactPII(pii As String, showRedactedPII As Boolean) As String

            If Not showRedactedPII Then
                ' Keeps the last four characters, e.g. "123456789" becomes "6789"; IDs of four
                ' characters or fewer are unchanged.
                pii = Right(pii, 4)
            End If

            Return pii

        End Function

        ''' <summary>
        ''' Gets formatted error text based on malformed rowPassed in
        ''' </summary>
        ''' <param name="malformed">Malformed row to create error text for</param>
        ''' <returns>Error text that indicates loction and description of error</returns>
        Private Shared Function GetErrorInfo(malformed As MalformedRow) As String

            Dim line As String = String.Format("Line={0}", malformed.LineNumber)
            Dim col As String = String.Format("Col={0}", malformed.ColumnNumber)
            Dim chr As String = String.Format("Char={0}", malformed.CharNumber)

            Dim errorText As String = String.Format("BAD FORMAT: {0} {1} {2}: {3}", _
                                line, col, chr, malformed.ErrorMessage)
            Return errorText
        End Function


    End Class

End Namespace
