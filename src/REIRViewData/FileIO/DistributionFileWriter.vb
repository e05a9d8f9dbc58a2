' Builds a plain-text dose distribution report for a submitted file and writes it to disk. Dose
' records of type "D" are first summed into one PersonDose per person key. Those totals are then
' sorted by TEDE into eighteen rows, each with a person count and a summed TEDE. Overall totals
' and validation counts follow. GetPersonDoses must run before the range helpers, which only read
' its list. Padded and Threed fix column widths so the numbers line up under the header.
Imports REIRView.Data.Validation
Imports System.Globalization


Namespace FileIO

    ''' <summary>
    ''' Writes the output for the dose distribution summary report
    ''' </summary>
    Public NotInheritable Class DistributionFileWriter

        ''' <summary>
        ''' A private constructor keeps the class from being instantiated, because every member is
        ''' shared.
        ''' </summary>
        <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()>
        Private Sub New()
        End Sub

        <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()>
        Public Shared Sub WriteDistributionFile(submitted As SubmittedFile, filePath As String)


            ' The whole report is built in memory, and the file is opened only once at the end.
            Dim sb As New Text.StringBuilder

            Utility.GetHeaderInfo(submitted.Header, sb)

            ' The header's spacing has to match the fixed widths that follow. Each row has a
            ' 28-character label, a 14-wide count from Padded and a 24-wide TEDE from Threed.
            sb.AppendLine("                                       Number                TEDE") 'take care with spacing here to align
            ' Cast expects every "D" record to be a Form5Record_Dose. Any other type would throw
            ' when the sequence is enumerated.
            Dim doses As IEnumerable(Of Form5Record_Dose) = submitted.Form5Records.Where(Function(r) r.RecordType = "D").Cast(Of Form5Record_Dose)

            ' The result is a concrete List. Each of the many range queries below walks the list
            ' again instead of regrouping the records.
            Dim doseRecs = GetPersonDoses(doses)
            ' The zero row counts persons whose summed TEDE is exactly 0. Its TEDE column is
            ' printed as a literal 0.000 instead of a sum.
            Dim zero = CountExposureRange(doseRecs, 0, 0)
            ' Both bounds are inclusive and stepped in thousandths. For example, a total of 0.250
            ' lands in range3 (0.25 to 0.499), not range2.
            Dim range1 = CountExposureRange(doseRecs, 0.001, 0.099)
            Dim TEDE1 = TEDE_SumExposureRange(doseRecs, 0.001, 0.099)
            Dim range2 = CountExposureRange(doseRecs, 0.1, 0.249)
            Dim TEDE2 = TEDE_SumExposureRange(doseRecs, 0.1, 0.249)
            Dim range3 = CountExposureRange(doseRecs, 0.25, 0.499)
            Dim TEDE3 = TEDE_SumExposureRange(doseRecs, 0.25, 0.499)
            Dim range4 = CountExposureRange(doseRecs, 0.5, 0.749)
            Dim TEDE4 = TEDE_SumExposureRange(doseRecs, 0.5, 0.749)
            Dim range5 = CountExposureRange(doseRecs, 0.75, 0.999)
            Dim TEDE5 = TEDE_SumExposureRange(doseRecs, 0.75, 0.999)
            Dim range6 = CountExposureRange(doseRecs, 1, 1.999)
            Dim TEDE6 = TEDE_SumExposureRange(doseRecs, 1, 1.999)
            Dim range7 = CountExposureRange(doseRecs, 2, 2.999)
            Dim TEDE7 = TEDE_SumExposureRange(doseRecs, 2, 2.999)
            Dim range8 = CountExposureRange(doseRecs, 3, 3.999)
            Dim TEDE8 = TEDE_SumExposureRange(doseRecs, 3, 3.999)
            Dim range9 = CountExposureRange(doseRecs, 4, 4.999)
            Dim TEDE9 = TEDE_SumExposureRange(doseRecs, 4, 4.999)
            Dim range10 = CountExposureRange(doseRecs, 5, 5.999)
            Dim TEDE10 = TEDE_SumExposureRange(doseRecs, 5, 5.999)
            Dim range11 = CountExposureRange(doseRecs, 6, 6.999)
            Dim TEDE11 = TEDE_SumExposureRange(doseRecs, 6, 6.999)
            Dim range12 = CountExposureRange(doseRecs, 7, 7.999)
            Dim TEDE12 = TEDE_SumExposureRange(doseRecs, 7, 7.999)
            Dim range13 = CountExposureRange(doseRecs, 8, 8.999)
            Dim TEDE13 = TEDE_SumExposureRange(doseRecs, 8, 8.999)
            Dim range14 = CountExposureRange(doseRecs, 9, 9.999)
            Dim TEDE14 = TEDE_SumExposureRange(doseRecs, 9, 9.999)
            Dim range15 = CountExposureRange(doseRecs, 10, 10.999)
            Dim TEDE15 = TEDE_SumExposureRange(doseRecs, 10, 10.999)
            Dim range16 = CountExposureRange(doseRecs, 11, 11.999)
            Dim TEDE16 = TEDE_SumExposureRange(doseRecs, 11, 11.999)
            ' The top row counts totals from 12 inclusive up to 999.999, although its label reads
            ' "> 12.00".
            Dim range17 = CountExposureRange(doseRecs, 12, 999.999)
            Dim TEDE17 = TEDE_SumExposureRange(doseRecs, 12, 999.999)
            ' Every label is padded to 28 characters, so the count and TEDE columns start at the
            ' same place on each row.
            Dim item1 As String = String.Format("No measurable exp.          {0}                   0.000", Padded(zero))
            Dim item2 As String = String.Format("Meas. - 0.100               {0}{1}", Padded(range1), Threed(TEDE1))
            Dim item3 As String = String.Format("0.100 - 0.250               {0}{1}", Padded(range2), Threed(TEDE2))
            Dim item4 As String = String.Format("0.250 - 0.500               {0}{1}", Padded(range3), Threed(TEDE3))
            Dim item5 As String = String.Format("0.500 - 0.750               {0}{1}", Padded(range4), Threed(TEDE4))
            Dim item6 As String = String.Format("0.750 - 1.000               {0}{1}", Padded(range5), Threed(TEDE5))
            Dim item7 As String = String.Format("1.000 - 2.000               {0}{1}", Padded(range6), Threed(TEDE6))
            Dim item8 As String = String.Format("2.000 - 3.000               {0}{1}", Padded(range7), Threed(TEDE7))
            Dim item9 As String = String.Format("3.000 - 4.000               {0}{1}", Padded(range8), Threed(TEDE8))
            Dim item10 As String = String.Format("4.000 - 5.000               {0}{1}", Padded(range9), Threed(TEDE9))
            Dim item11 As String = String.Format("5.000 - 6.000               {0}{1}", Padded(range10), Threed(TEDE10))
            Dim item12 As String = String.Format("6.000 - 7.000               {0}{1}", Padded(range11), Threed(TEDE11))
            Dim item13 As String = String.Format("7.000 - 8.000               {0}{1}", Padded(range12), Threed(TEDE12))
            Dim item14 As String = String.Format("8.000 - 9.000               {0}{1}", Padded(range13), Threed(TEDE13))
            Dim item15 As String = String.Format("9.000 - 10.00               {0}{1}", Padded(range14), Threed(TEDE14))
            Dim item16 As String = String.Format("10.00 - 11.00               {0}{1}", Padded(range15), Threed(TEDE15))
            Dim item17 As String = String.Format("11.00 - 12.00               {0}{1}", Padded(range16), Threed(TEDE16))
            Dim item18 As String = String.Format("      > 12.00               {0}{1}", Padded(range17), Threed(TEDE17))
            sb.AppendLine(item1)
            sb.AppendLine(item2)
            sb.AppendLine(item3)
            sb.AppendLine(item4)
            sb.AppendLine(item5)
            sb.AppendLine(item6)
            sb.AppendLine(item7)
            sb.AppendLine(item8)
            sb.AppendLine(item9)
            sb.AppendLine(item10)
            sb.AppendLine(item11)
            sb.AppendLine(item12)
            sb.AppendLine(item13)
            sb.AppendLine(item14)
            sb.AppendLine(item15)
            sb.AppendLine(item16)
            sb.AppendLine(item17)
            sb.AppendLine(item18)
            sb.AppendLine()
            ' This counts persons with a positive summed TEDE, not raw records.
            sb.AppendLine(String.Format("Number with Measurable:     {0}", Padded(doseRecs.Where(Function(pd) pd.TEDE > 0).Count)))
            ' Total Monitored counts person groups, not records. For example, two "D" records with
            ' the same EmployeeID, ID_Type and PrimaryLicense count as one.
            sb.AppendLine(String.Format("Total Monitored:            {0}", Padded(doseRecs.Count)))
            ' The collective totals are summed over all persons, including any whose TEDE falls
            ' outside every row.
            sb.AppendLine(String.Format("Total Collective TEDE (rem):              {0}", Threed(doseRecs.Sum(Function(pd) pd.TEDE))))
            sb.AppendLine(String.Format("Total CDE:                                {0}", Threed(doseRecs.Sum(Function(pd) pd.CDE))))
            sb.AppendLine(String.Format("Total CEDE:                               {0}", Threed(doseRecs.Sum(Function(pd) pd.CEDE))))
            ' Intake records are counted raw from Form5Records with type "I", without grouping by
            ' person.
            sb.AppendLine(String.Format("Number of Intake Records:   {0}", Padded(submitted.Form5Records.Where(Function(r) r.RecordType = "I").Count)))
            sb.AppendLine()


            ' Both counts are computed once and reused for the status lines and for the test that
            ' adds the notice.
            Dim errorCount As Integer = GetErrorCount(submitted)
            Dim warningCount As Integer = GetWarningCount(submitted)

            sb.AppendLine("            Validation Status")
            sb.AppendLine(String.Format("Errors:                     {0}", Padded(errorCount)))
            sb.AppendLine(String.Format("Warnings:                   {0}", Padded(warningCount)))
            sb.AppendLine()

            'If warnings or errors are present, recommend that the values are questionable
            If errorCount > 0 Or warningCount > 0 Then
                ' The notice and the detailed breakdown appear only when the error count or the
                ' warning count is above zero.
                sb.AppendLine("Note: The results of this report are in question due to issues identified by REIRView.")
                sb.AppendLine("Please examine and verify the following warnings and/or errors.  ")
                sb.AppendLine("Note that WARNING alerts are generally about format and data that appear questionable,  ")
                sb.AppendLine("while ERROR alerts generally indicate values that are inconsistent")
                sb.AppendLine("or appear to be invalid that the licensee should address prior to submittal.  ")
                sb.AppendLine()
                Utility.GetErrorCountInfo(submitted, sb)
            End If

            ' This StreamWriter constructor overwrites any existing file. Using disposes the
            ' writer, which flushes it even if Write throws.
            Using sw As IO.StreamWriter = New IO.StreamWriter(filePath)
                sw.Write(sb.ToString())
            End Using

        End Sub

        ''' <summary>
        ''' Grouping uses an anonymous type with Key fields, so two records match only when all
        ''' three values are equal. The same employee under a different PrimaryLicense stays a
        ''' separate PersonDose. Each group's TEDE, CEDE and CDE values are converted with
        ''' Utility.GetDecimalForDose and added up.
        ''' </summary>
        Public Shared Function GetPersonDoses(doseRecords As IEnumerable(Of Form5Record_Dose)) As IEnumerable(Of PersonDose)

            'Get list of person doses, retaining multiple doses for same person separately
            Dim doses = doseRecords.GroupBy(Function(d) New With {Key d.EmployeeID, Key d.ID_Type, Key d.PrimaryLicense})

            Dim totalPersonDoses = New List(Of PersonDose)
            For Each doseRecord In doses
                ' The totals are reset for each group, so sums never carry over between persons.
                Dim tede As Decimal = 0
                Dim cede As Decimal = 0
                Dim cde As Decimal = 0

                For Each doseForPerson In doseRecord
                    tede += Utility.GetDecimalForDose(doseForPerson.TEDE)
                    cede += Utility.GetDecimalForDose(doseForPerson.CEDE)
                    cde += Utility.GetDecimalForDose(doseForPerson.CDE)
                Next
                ' Only the three sums are kept. The grouping key is dropped, so later steps can't
                ' tell persons apart.
                totalPersonDoses.Add(New PersonDose(tede, cede, cde))
            Next
            Return totalPersonDoses

        End Function

        ''' <summary>
        ''' Both bounds are inclusive, and this uses the same test as TEDE_SumExposureRange so that
        ''' each row's count and sum cover the same persons.
        ''' </summary>
        Public Shared Function CountExposureRange(pds As IEnumerable(Of PersonDose), minTEDE As Decimal, maxTEDE As Decimal) As Integer
            Return pds.Where(Function(pd) pd.TEDE >= minTEDE And pd.TEDE <= maxTEDE).Count
        End Function

        ''' <summary>
        ''' When no person falls in the range, Sum over the empty sequence returns 0, which prints
        ''' as 0.000.
        ''' </summary>
        Public Shared Function TEDE_SumExposureRange(pds As IEnumerable(Of PersonDose), minTEDE As Decimal, maxTEDE As Decimal) As Decimal
            Return pds.Where(Function(pd) pd.TEDE >= minTEDE And pd.TEDE <= maxTEDE).Sum(Function(pd) pd.TEDE)
        End Function

        ''' <summary>
        ''' Errors come from three places: file-level errors, record-level errors, and one error for
        ''' each malformed row.
        ''' </summary>
        Public Shared Function GetErrorCount(submitted As SubmittedFile) As Integer
            Dim count As Integer = (From e In submitted.ErrorsForEntity Where e.ErrorLevel = ErrorLevel.IsError).Count
            count += submitted.Form5Records.SelectMany(Function(r) (From e In r.ErrorsForEntity Where e.ErrorLevel = ErrorLevel.IsError)).Count
            count += submitted.MalformedRows.Count
            Return count
        End Function

        ''' <summary>
        ''' Warnings come from file-level and record-level lists only. Malformed rows never add to
        ''' this count.
        ''' </summary>
        Public Shared Function GetWarningCount(submitted As SubmittedFile) As Integer
            Dim count As Integer = (From e In submitted.ErrorsForEntity Where e.ErrorLevel = ErrorLevel.IsWarning).Count
            count += submitted.Form5Records.SelectMany(Function(r) (From e In r.ErrorsForEntity Where e.ErrorLevel = ErrorLevel.IsWarning)).Count
            Return count
        End Function

        ''' <summary>
        ''' The culture is built with user overrides off, so the decimal separator is always a
        ''' period whatever the machine's settings. A new CultureInfo has a writable
        ''' NumberFormatInfo, which is why NumberDecimalDigits can be set. "F" then prints three
        ''' decimals; for example, 1.5 becomes "1.500", left-padded to 24 characters.
        ''' </summary>
        <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()>
        Private Shared Function Threed(number As Decimal) As String
            Dim nfi As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat
            nfi.NumberDecimalDigits = 3
            Return number.ToString("F", nfi).PadLeft(24)
        End Function

        ''' <summary>
        ''' Right-aligns the count within 14 characters. A longer number is not truncated; it pushes
        ''' the rest of the line to the right.
        ''' </summary>
        <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()>
        Private Shared Function Padded(number As Integer) As String
            Return CStr(number).PadLeft(14)
        End Function

    End Class

    ''' <summary>
    ''' An immutable holder for one person's summed doses. The private parameterless constructor
    ''' forces callers to supply all three values.
    ''' </summary>
    <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()>
    Public Class PersonDose
        Private _tede As Decimal = 0
        Private _cede As Decimal = 0
        Private _cde As Decimal = 0

        Private Sub New()
        End Sub

        Public Sub New(tede As Decimal, cede As Decimal, cde As Decimal)
            _tede = tede
            _cede = cede
            _cde = cde
        End Sub

        Public ReadOnly Property TEDE As Decimal
            Get
                Return _tede
            End Get
        End Property

        Public ReadOnly Property CEDE As Decimal
            Get
                Return _cede
            End Get
        End Property

        Public ReadOnly Property CDE As Decimal
            Get
                Return _cde
            End Get
        End Property

    End Class


End Namespace
