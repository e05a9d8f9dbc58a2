Imports REIRView.Data.Validation
Imports System.Collections.ObjectModel
''' <summary>
''' Represents a submitted file
''' </summary>
Public Class SubmittedFile 
    Inherits EntityBase

    Private _header As Header
    Private _malformedRows As IList(Of MalformedRow)
    Private _form5Records As IList(Of Form5RecordBase)
    ''' <summary>
    ''' Starts at the NotInitialized sentinel so that MonitoringYear works the value out on first
    ''' read.
    ''' </summary>
    Private _monitoringYear As Integer = MonitoringYearInit.NotInitialized 'Represents the monitoring year of this file (earliest year among Dose records in file, regardless of what the file is titled)

    <Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()> Private Sub New()
        'Private constructor needed for classes that inherit EntityBase to enable reflection
    End Sub

    ''' <summary>
    ''' A header row that failed to parse is not kept as Header. It goes into the malformed rows
    ''' instead, and Header stays Nothing.
    ''' </summary>
    Friend Sub New(ByVal header As DataRowBase, _
                   ByVal form5Records As IEnumerable(Of Form5RecordBase), _
                   ByVal malformed As IEnumerable(Of MalformedRow))
        If Not TypeOf (header) Is MalformedRow Then
            _header = header
            _form5Records = form5Records
            _malformedRows = malformed
        Else
            _form5Records = form5Records
            _malformedRows = malformed
            ' Index 0 keeps the header row ahead of the data rows in MalformedRows.
            _malformedRows.Insert(0, header)
        End If
    End Sub

    ''' <summary>
    ''' Nothing when the header row was malformed, and in that case the license check passes every
    ''' record.
    ''' </summary>
    Public ReadOnly Property Header() As Header
        Get
            Return _header
        End Get
    End Property

    Public ReadOnly Property MalformedRows() As IList(Of MalformedRow)
        Get
            Return _malformedRows
        End Get
    End Property

    ''' <summary>
    ''' Each validator names a private method below by string, so renaming one of those methods
    ''' breaks its check. Overlapping periods are an error, while contiguous periods are only a
    ''' warning.
    ''' </summary>
    <CustomValidator("ValidateForm5Record_MultipleDosesOverlap", ErrorLevel.IsError, 11, 108), _
     CustomValidator("ValidateForm5Record_MultipleDosesContiguous", ErrorLevel.IsWarning, 11, 108), _
     CustomValidator("ValidateForm5Record_MonitoringYear", ErrorLevel.IsError, 0, 0), _
     CustomValidator("ValidateForm5Record_Licenses", ErrorLevel.IsError, 3, 18)> _
    Public ReadOnly Property Form5Records() As IList(Of Form5RecordBase)
        Get
            Return _form5Records
        End Get
    End Property

    ''' <summary>
    ''' Both values are negative, so they can never match a real year.
    ''' </summary>
    Private Enum MonitoringYearInit
        NotInitialized = -2
        NoDoseRecords = -1
    End Enum

    Public ReadOnly Property MonitoringYear() As Integer
        Get
            ' Computed once on first read and cached. Records added to Form5Records later do not
            ' change it.
            If _monitoringYear = MonitoringYearInit.NotInitialized Then
                'Determine monitoring year of this submitted file from the collection of Dose records

                'Grab all Dose records from Form5Records
                Dim doseRecords = (From r In Form5Records Where r.RecordType = "D").Cast(Of Form5Record_Dose)()

                ' Example: start dates 2012-12-20 and 2013-01-05 give a monitoring year of 2012.
                If doseRecords.Count > 0 Then
                    'The effective monitoring year of each Dose record is the year of its monitoring start date
                    'The monitoring year of this file is the monitoring year that is farthest in the past, i.e. minimum year among the Dose records
                    _monitoringYear = doseRecords.Min(Function(d) d.MonitoringStartDate).Year
                Else
                    ' MonitoringYear then returns -1, which is not a real year.
                    _monitoringYear = MonitoringYearInit.NoDoseRecords
                End If
            End If

            Return _monitoringYear
        End Get
    End Property

    ''' <summary>
    ''' Passes when Header is Nothing. Otherwise it reports only the first record whose primary
    ''' license is neither the header's primary license nor one of its other licenses.
    ''' </summary>
    Private Sub ValidateForm5Record_Licenses(ByVal sender As Object, ByVal e As REIRView.Data.Validation.CustomValidationEventArgs)
        Dim lineNumber As Integer = 0
        Dim piiValue As String = String.Empty
        Dim piiType As String = String.Empty
        Dim firstName As String = String.Empty
        Dim lastName As String = String.Empty

        If Me.Header IsNot Nothing Then
            'Ensure the primary license of each Form 5 record is a primary or other license listed in the header
            'Virtually combine primary license with other licenses into one collection
            Dim licenseNumbers As New List(Of String)(Me.Header.OtherLicenses)
            ' Contains uses ordinal, case-sensitive string equality, so license numbers must match
            ' exactly.
            licenseNumbers.Insert(0, Me.Header.PrimaryLicense)

            Dim invalidLicenseNumber As Boolean = False

            For Each record In Me.Form5Records
                invalidLicenseNumber = Not licenseNumbers.Contains(record.PrimaryLicense)
                If invalidLicenseNumber Then
                    lineNumber = record.LineNumber
                    piiValue = record.EmployeeID
                    piiType = record.ID_Type
                    ' Only Dose records carry names. For other record types, FirstName and
                    ' LastName stay empty.
                    If (TypeOf record Is Form5Record_Dose) Then
                        firstName = DirectCast(record, Form5Record_Dose).FirstName
                        lastName = DirectCast(record, Form5Record_Dose).LastName
                    End If
                    Exit For
                End If
            Next

            If invalidLicenseNumber Then
                e.IsValid = False
                e.LineNumber = lineNumber
                e.ErrorMessage = ERR_MSG_LICENSE_NO_MATCH
                e.PII = piiValue
                e.PII_Type = piiType
                e.FirstName = firstName
                e.LastName = lastName
                Exit Sub
            End If
        End If

        e.IsValid = True
    End Sub

    ''' <summary>
    ''' A single Dose record whose start or end date falls outside the window fails the whole file.
    ''' Other record types are not checked.
    ''' </summary>
    Private Sub ValidateForm5Record_MonitoringYear(ByVal sender As Object, ByVal e As REIRView.Data.Validation.CustomValidationEventArgs)
        'Check that each record, particularly Dose records, have monitoring start dates within the monitoring period of the SubmittedFile, i.e. Monitoring Year / Monitoring Year + 1
        Dim doseRecords As IEnumerable(Of Form5Record_Dose) = (From r In Form5Records Where r.RecordType = "D").Cast(Of Form5Record_Dose)()

        ' For monitoring year 2012 the window runs from 2012-01-01 to 2013-01-31, so dates may run
        ' into January of the next year.
        If doseRecords.Count > 0 Then
            'If any Dose record within the file falls outside the expected monitoring period, flag an error
            Dim anyDoseRecord_OutsideMonitoringPeriod As Boolean = doseRecords.Any(Function(d) Utility.IsDateOutsideRange(New Date(MonitoringYear, 1, 1), New Date(MonitoringYear + 1, 1, 31), d.MonitoringStartDate)) OrElse _
                                                                    doseRecords.Any(Function(d) Utility.IsDateOutsideRange(New Date(MonitoringYear, 1, 1), New Date(MonitoringYear + 1, 1, 31), d.MonitoringEndDate))

            If anyDoseRecord_OutsideMonitoringPeriod Then
                e.IsValid = False
                ' The error belongs to the file as a whole, so no row's line number is given.
                e.LineNumber = 0
                e.ErrorMessage = ERR_MSG_MONYEAR_OUTLIER
                Exit Sub
            End If
        End If

        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Only the first matching pair is reported.
    ''' </summary>
    Private Sub ValidateForm5Record_MultipleDosesContiguous(ByVal sender As Object, ByVal e As REIRView.Data.Validation.CustomValidationEventArgs)
        'Ensure that situation of multiple dose records with contiguous monitoring periods for the same license, PII, and PII_Type is flagged
        Dim lineNumber As Integer = 0
        Dim otherLineNumber As Integer = 0
        Dim invalidRecords As Boolean = False

        Dim doseRecords_Grouped = (From r In Form5Records Where r.RecordType = "D").GroupBy(Function(d) d.EmployeeID)

        ' Grouping by EmployeeID keeps only people with two or more Dose records. sameIdentifiers
        ' also requires an equal ID_Type and PrimaryLicense.
        Dim duplicateRecords = (From r In doseRecords_Grouped Where r.Count > 1).SelectMany(Function(r) r).ToList

        Dim empId As String = String.Empty
        Dim pt As String = String.Empty
        Dim firstName As String = String.Empty
        Dim lastName As String = String.Empty

        ' A non-empty list always holds at least two records here, because only groups larger than
        ' one are kept.
        If duplicateRecords.Count > 1 Then
            ' The flattened list mixes all groups, so pairs from different employees are compared
            ' too and then rejected by sameIdentifiers.
            For i As Integer = 0 To duplicateRecords.Count - 1
                For j As Integer = i + 1 To duplicateRecords.Count - 1
                    Dim empId1 As String = duplicateRecords.Item(i).EmployeeID
                    Dim pt1 As String = duplicateRecords.Item(i).ID_Type
                    Dim lc1 As String = duplicateRecords.Item(i).PrimaryLicense

                    Dim empId2 As String = duplicateRecords.Item(j).EmployeeID
                    Dim pt2 As String = duplicateRecords.Item(j).ID_Type
                    Dim lc2 As String = duplicateRecords.Item(j).PrimaryLicense

                    ' String.Equals treats two Nothing values as equal, so records missing the
                    ' same field still match.
                    Dim sameIdentifiers As Boolean = String.Equals(empId1, empId2) And String.Equals(pt1, pt2) And String.Equals(lc1, lc2)

                    Dim ms1 As Date = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).MonitoringStartDate
                    Dim me1 As Date = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).MonitoringEndDate
                    Dim dayAfter_me1 As Date = DateAdd(DateInterval.Day, 1, me1)
                    Dim ms2 As Date = DirectCast(duplicateRecords.Item(j), Form5Record_Dose).MonitoringStartDate
                    Dim me2 As Date = DirectCast(duplicateRecords.Item(j), Form5Record_Dose).MonitoringEndDate
                    Dim dayAfter_me2 As Date = DateAdd(DateInterval.Day, 1, me2)
                    ' Periods include both their days. Adding a day to each end date widens the
                    ' overlap test, so a period starting the day after the other ends also
                    ' matches: 2012-01-01 to 2012-06-30 paired with a period starting 2012-07-01
                    ' is flagged.
                    Dim contiguousMonitoringDates As Boolean = (ms1 <= dayAfter_me2 And dayAfter_me1 >= ms2)
                    ' Excludes pairs that overlap, even by one shared day, since
                    ' ValidateForm5Record_MultipleDosesOverlap reports those.
                    Dim notOverlappingMonitoringDates As Boolean = Not (ms1 <= me2 And me1 >= ms2)
                    invalidRecords = (sameIdentifiers) AndAlso (contiguousMonitoringDates) AndAlso (notOverlappingMonitoringDates)
                    If invalidRecords Then
                        lineNumber = duplicateRecords.Item(i).LineNumber
                        otherLineNumber = duplicateRecords.Item(j).LineNumber
                        empId = empId1
                        pt = pt1
                        firstName = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).FirstName
                        lastName = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).LastName
                        Exit For
                    End If
                Next
                ' Exit For only left the inner loop. Leaving the outer loop here keeps the found
                ' pair from being overwritten by later comparisons.
                If invalidRecords Then Exit For
            Next
        End If

        'If any two records with same EmpID and ID_Type (and license) have contiguous monitoring periods, then flag an error
        If invalidRecords Then
            e.IsValid = False
            e.LineNumber = lineNumber
            e.ErrorMessage = String.Format(ERR_MSG_MULTIPLE_DOSE_CONTIG, lineNumber.ToString, otherLineNumber.ToString)
            e.PII = empId
            e.PII_Type = pt
            e.FirstName = firstName
            e.LastName = lastName
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateForm5Record_MultipleDosesOverlap(ByVal sender As Object, ByVal e As REIRView.Data.Validation.CustomValidationEventArgs)
        'Ensure that situation of multiple dose records with overlapping monitoring periods for the same license, PII, and PII_Type is flagged
        Dim lineNumber As Integer = 0
        Dim otherLineNumber As Integer = 0
        Dim invalidRecords As Boolean = False

        Dim doseRecords_Grouped = (From r In Form5Records Where r.RecordType = "D").GroupBy(Function(d) d.EmployeeID)

        Dim duplicateRecords = (From r In doseRecords_Grouped Where r.Count > 1).SelectMany(Function(r) r).ToList

        Dim empId As String = String.Empty
        Dim pt As String = String.Empty
        Dim firstName As String = String.Empty
        Dim lastName As String = String.Empty

        If duplicateRecords.Count > 1 Then
            For i As Integer = 0 To duplicateRecords.Count - 1
                For j As Integer = i + 1 To duplicateRecords.Count - 1
                    Dim empId1 As String = duplicateRecords.Item(i).EmployeeID
                    Dim pt1 As String = duplicateRecords.Item(i).ID_Type
                    Dim lc1 As String = duplicateRecords.Item(i).PrimaryLicense

                    Dim empId2 As String = duplicateRecords.Item(j).EmployeeID
                    Dim pt2 As String = duplicateRecords.Item(j).ID_Type
                    Dim lc2 As String = duplicateRecords.Item(j).PrimaryLicense

                    Dim sameIdentifiers As Boolean = String.Equals(empId1, empId2) And String.Equals(pt1, pt2) And String.Equals(lc1, lc2)

                    Dim ms1 As Date = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).MonitoringStartDate
                    Dim me1 As Date = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).MonitoringEndDate
                    Dim ms2 As Date = DirectCast(duplicateRecords.Item(j), Form5Record_Dose).MonitoringStartDate
                    Dim me2 As Date = DirectCast(duplicateRecords.Item(j), Form5Record_Dose).MonitoringEndDate
                    ' Periods include both their days, so one shared day is an overlap.
                    ' 2012-01-01 to 2012-06-30 overlaps 2012-06-30 to 2012-12-31 but not
                    ' 2012-07-01 to 2012-12-31.
                    Dim overlappingMonitoringDates As Boolean = (ms1 <= me2) And (me1 >= ms2)
                    invalidRecords = (sameIdentifiers) AndAlso (overlappingMonitoringDates)
                    If invalidRecords Then
                        lineNumber = duplicateRecords.Item(i).LineNumber
                        otherLineNumber = duplicateRecords.Item(j).LineNumber
                        empId = empId1
                        pt = pt1
                        firstName = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).FirstName
                        lastName = DirectCast(duplicateRecords.Item(i), Form5Record_Dose).LastName
                        Exit For
                    End If
                Next
                ' Exit For only left the inner loop. Leaving the outer loop here keeps the found
                ' pair from being overwritten.
                If invalidRecords Then Exit For
            Next
        End If

        'If any two records with same EmpID and ID_Type (and license) have overlapping monitoring periods, then flag an error
        If invalidRecords Then
            e.IsValid = False
            e.LineNumber = lineNumber
            e.ErrorMessage = String.Format(ERR_MSG_MULTIPLE_DOSE_OVERLAP, lineNumber.ToString, otherLineNumber.ToString)
            e.PII = empId
            e.PII_Type = pt
            e.FirstName = firstName
            e.LastName = lastName
        Else
            e.IsValid = True
        End If
    End Sub
End Class
