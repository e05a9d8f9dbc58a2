' Shared helpers for parsing fixed-format submission fields and for writing report text. The
' parsing functions use en-US rules and return a flag rather than throwing, except
' ReadSpaceBetweenFields, which throws on a bad separator. The report writers append to a
' caller-supplied StringBuilder: header details first, then counts of error-list entries grouped
' by validator.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports REIRView.Data.Validation
Imports System.Reflection
Imports System.IO
Imports System.Diagnostics.CodeAnalysis

<ExcludeFromCodeCoverage()>
Friend Module Utility
    Private _cu As New CultureInfo("en-US")
    Public DTM_MIN_VALUE As Date = Date.MinValue

    Public Function ConvertsToDate(ByVal str As String, ByRef value As DateTime) As Boolean
        ' NOTE: Require that dates start with the year.  Will not accept 1/1/2012, MUST be 20120101
        Dim format As String = "yyyyMMdd"

        ' Exact match: "20120101" parses, while "2012-01-01" or the impossible "20120230" return
        ' False with value set to DateTime.MinValue.
        Return DateTime.TryParseExact(str, format, _cu, DateTimeStyles.None, value)
    End Function

    Public Function ContainsOnlyNumbers(ByVal str As String) As Boolean
        ' The + requires at least one digit, so an empty string returns False.
        Dim isValid As Boolean = Regex.IsMatch(str, "^[0-9]+$")
        Return isValid
    End Function

    Public Function IsDecimalNumber(ByVal str As String) As Boolean
        ' making up value to convert into
        Dim value As Double = 0D
        ' AllowDecimalPoint permits no sign, whitespace or thousands separator: "2.5" passes but
        ' "-2.5", " 2.5" and "1,000" fail.
        Return Double.TryParse(str, NumberStyles.AllowDecimalPoint, New CultureInfo("en-US"), value)
    End Function

    Public Sub ReadSpaceBetweenFields(ByVal sr As IO.StringReader)
        Dim c(0) As Char
        ' At end of input Read copies nothing and c(0) keeps its default null character, so a
        ' missing separator at the end does not throw.
        sr.Read(c, 0, 1)
        If c(0).ToString() <> vbNullChar.ToString() AndAlso Not String.IsNullOrWhiteSpace(c(0).ToString()) Then
            Throw New ApplicationException("File formatting is invalid")
        End If
    End Sub

    Public Function GetDescription(ByVal value As [Enum]) As String
        Dim type As Type = value.[GetType]()
        ' GetName returns Nothing for a value matching no single member; that case, or a member
        ' without a Description attribute, yields Nothing.
        Dim name As String = [Enum].GetName(type, value)
        If name IsNot Nothing Then
            Dim field As FieldInfo = type.GetField(name)
            If field IsNot Nothing Then
                Dim attr As DescriptionAttribute = TryCast(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)
                If attr IsNot Nothing Then
                    Return attr.Description
                End If
            End If
        End If
        Return Nothing
    End Function

    Public Function IsDateOutsideRange(rangeStart As DateTime, rangeEnd As DateTime, dateToCheck As DateTime) As Boolean
        Return dateToCheck < rangeStart Or dateToCheck > rangeEnd
    End Function

    ''' <summary>
    ''' header is Nothing when the header line broke after its date and was kept as a malformed
    ''' row. Only the date is written then.
    ''' </summary>
    Public Sub GetHeaderInfo(ByVal header As Header, ByRef sb As System.Text.StringBuilder)
        sb.AppendLine(Today.ToShortDateString())
        If header Is Nothing Then
            sb.AppendLine()
            Return
        End If
        sb.AppendLine(String.Format("File: {0}", header.FilePath))
        sb.AppendLine(String.Format("License No: {0}", header.PrimaryLicense))
        sb.AppendLine(String.Format("Licensee Name: {0}", header.LicenseeName))
        sb.AppendLine(String.Format("Contact Person: {0}", header.Contact))
        Dim other As String = "Associated Licenses:"
        ' Licenses are joined with single spaces; with none the line is just the label.
        For Each l As String In header.OtherLicenses
            other = String.Format("{0} {1}", other, l)
        Next
        sb.AppendLine(other)
        sb.AppendLine()
    End Sub

    Public Sub GetErrorCountInfo(ByVal submitted As SubmittedFile, ByRef sb As System.Text.StringBuilder)
        Dim fileErrors As IList(Of CustomValidatorAttribute) = submitted.ErrorsForEntity
        Dim groupedErrors As IEnumerable(Of IGrouping(Of String, CustomValidatorAttribute)) = fileErrors.GroupBy(Function(e) e.UniqueKey)
        For Each item As IGrouping(Of String, CustomValidatorAttribute) In groupedErrors
            sb.AppendLine(String.Format("{0}: ({1})", item.First.ErrorMessage, item.Count()))
        Next

        ' Errors from every Form5 record are grouped together, separately from file-level errors,
        ' so a key that occurs in both produces two lines.
        For Each item As IGrouping(Of String, CustomValidatorAttribute) In submitted.Form5Records.SelectMany(Function(f5) f5.ErrorsForEntity).GroupBy(Function(e) e.UniqueKey)
            sb.AppendLine(String.Format("{0}: ({1})", item.First.ErrorMessage, item.Count()))
        Next

        sb.AppendLine()
    End Sub

    Public Function GetDecimalForDose(ByVal dose As String) As Decimal
        ' A non-number or a value of zero or less gives 0: "3.2" returns 3.2, while "0" and "-1"
        ' return 0.
        If IsDecimalNumber(dose) AndAlso CDec(dose) > 0 Then
            Return CDec(dose)
        Else
            Return 0D
        End If
    End Function

End Module
