' Models one dose record, record type "D", from a submitted file and checks it. The constructor
' strips surrounding quotes and whitespace from each text field, read-only properties expose the
' values, and CustomValidator attributes on those properties name private handlers that judge the
' value and report through the CustomValidationEventArgs they receive. Each handler sets e.IsValid
' and, on failure, fills in the line number, a message and the person's identifying fields. The
' three date strings are parsed lazily on first read and cached, so all date checks share one
' conversion. Cross-field rules tie TEDE to EDEX or DDE plus CEDE depending on the EDEX flag, tie
' TODE to DDE plus CDE, and compare CEDE against intake records in the same parent file.
Imports REIRView.Data.Validation
Imports System.Text.RegularExpressions


''' <summary>
''' Identity fields and the parent-file link come from Form5RecordBase; the handlers here read
''' LineNumber, EmployeeID, ID_Type, PrimaryLicense, PrepDateAsDate and ParentFile through it.
''' </summary>
Public Class Form5Record_Dose
    Inherits Form5RecordBase

    ''' <summary>
    ''' Text fields start as String.Empty, but the constructor overwrites every one of them, so
    ''' after construction their values come only from the arguments.
    ''' </summary>
    Private _firstName As String = String.Empty
    Private _middleInitial As String = String.Empty
    Private _lastName As String = String.Empty
    Private _sex As String = String.Empty
    Private _dob As String = String.Empty
    ''' <summary>
    ''' _dobDate and _converted_DOB form a one-shot cache for DOB_Date: the date stays at its
    ''' default until the first read tries the conversion, and the flag then blocks any further
    ''' attempt.
    ''' </summary>
    Private _dobDate As Date
    Private _converted_DOB As Boolean = False
    Private _monitoringStart As String = String.Empty
    ''' <summary>
    ''' Cache for MonitoringStartDate, read by the start-date checks, the period order and duration
    ''' checks and the age-at-start test in ValidateDOB_Majority.
    ''' </summary>
    Private _monitoringStartDate As Date
    Private _convertedStartDate As Boolean = False
    Private _monitoringEnd As String = String.Empty
    ''' <summary>
    ''' Cache for MonitoringEndDate; the DOB, duration, order and prep-date checks all read it, so
    ''' the end string is parsed at most once per record.
    ''' </summary>
    Private _monitoringEndDate As Date
    Private _convertedEndDate As Boolean = False
    Private _reportType As String = String.Empty
    Private _exposureType As String = String.Empty
    ''' <summary>
    ''' Chooses which dose rules apply: True enables the EDEX checks, the EDEX + CEDE sum for TEDE
    ''' and the plain ND/NR rules, while False selects the DDE + CEDE sum and the Rev2 rules.
    ''' </summary>
    Private _isEDEXrecord As Boolean
    ''' <summary>
    ''' Dose values stay as text because, besides numbers, they may hold the codes ND and NR, and NC
    ''' for CDE and TODE, which the handlers treat differently from numbers.
    ''' </summary>
    Private _edex As String = String.Empty
    Private _dde As String = String.Empty
    Private _lde As String = String.Empty
    Private _sdewb As String = String.Empty
    Private _sdeme As String = String.Empty
    Private _cede As String = String.Empty
    Private _cde As String = String.Empty
    Private _tede As String = String.Empty
    Private _tode As String = String.Empty

#Region "Constructor"
    ''' <summary>
    ''' Takes each field as raw text plus the EDEX flag. A Nothing text argument would throw a
    ''' NullReferenceException at its Trim call, so callers must pass empty strings for absent
    ''' fields.
    ''' </summary>
    Friend Sub New(parent As SubmittedFile, lineNumber As Integer, employeeID As String, idType As String, primaryLicense As String, _
                   prepDate As String, fName As String, mi As String, lName As String, sex As String, dob As String, _
                   mStart As String, mEnd As String, rType As String, xType As String, isEDEX As Boolean, edex As String, _
                   dde As String, lde As String, sdewb As String, sdeme As String, cede As String, cde As String, _
                   tede As String, tode As String)
        ' The first six values go to the base class; the handlers below read identity and line
        ' data only through base members.
        MyBase.New(parent, lineNumber, employeeID, idType, primaryLicense, prepDate)

        ' Quotes are stripped before whitespace, and only at the very ends. "Smith " becomes
        ' Smith; a value with a space before its opening quote, as in  "Smith", loses only the
        ' closing quote and ends up as "Smith with the leading quote kept. Runs of quotes such as
        ' ""Smith"" are removed entirely.
        _firstName = fName.Trim("""")
        _firstName = _firstName.Trim
        _middleInitial = mi.Trim("""")
        _middleInitial = _middleInitial.Trim
        _lastName = lName.Trim("""")
        _lastName = _lastName.Trim
        _sex = sex.Trim("""")
        _sex = _sex.Trim
        _dob = dob.Trim("""")
        _dob = _dob.Trim
        _monitoringStart = mStart.Trim("""")
        _monitoringStart = _monitoringStart.Trim
        _monitoringEnd = mEnd.Trim("""")
        _monitoringEnd = _monitoringEnd.Trim
        _reportType = rType.Trim("""")
        _reportType = _reportType.Trim
        _exposureType = xType.Trim("""")
        _exposureType = _exposureType.Trim
        _isEDEXrecord = isEDEX
        ' Dose fields get the same quote-then-space trim, and the handlers compare the resulting
        ' strings directly against ND, NR and NC, so any leftover character makes a code look like
        ' invalid text.
        _edex = edex.Trim("""")
        _edex = _edex.Trim
        _dde = dde.Trim("""")
        _dde = _dde.Trim
        _lde = lde.Trim("""")
        _lde = _lde.Trim
        _sdewb = sdewb.Trim("""")
        _sdewb = _sdewb.Trim
        _sdeme = sdeme.Trim("""")
        _sdeme = _sdeme.Trim
        _cede = cede.Trim("""")
        _cede = _cede.Trim
        _cde = cde.Trim("""")
        _cde = _cde.Trim
        _tede = tede.Trim("""")
        _tede = _tede.Trim
        _tode = tode.Trim("""")
        _tode = _tode.Trim
    End Sub
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Marks dose records; ValidateCEDE_HasIntake and ValidateIntakeHasCEDE read the same property
    ''' on sibling records to pick out the ones marked I.
    ''' </summary>
    Public Overrides ReadOnly Property RecordType As String
        Get
            Return "D"
        End Get
    End Property

    ''' <summary>
    ''' Both name handlers are warnings. The two numbers are attribute arguments that this class
    ''' never reads.
    ''' </summary>
    <CustomValidator("ValidateFirstName", ErrorLevel.IsWarning, 6, 43)>
    <CustomValidator("ValidateFirstName_Train", ErrorLevel.IsWarning, 6, 43)>
    Public ReadOnly Property FirstName As String
        Get
            Return _firstName
        End Get
    End Property


    ''' <summary>
    ''' Accepts 1 to FIELD_LEN_FIRST_NAME characters after trimming, so a blank or all-quote first
    ''' name fails.
    ''' </summary>
    Private Sub ValidateFirstName(sender As Object, e As CustomValidationEventArgs)

        ' The constructor always leaves a non-Nothing string, so Length can be read without a null
        ' check; Or evaluates both length tests, which is harmless here.
        If (FirstName.Length < 1) Or (FirstName.Length > FIELD_LEN_FIRST_NAME) Then
            With e
                ' On failure the handler copies the line number and the person's identifiers into
                ' e, so the reported issue can be tied back to the row and employee; the same
                ' block recurs in each handler below.
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_FNAME
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Case-insensitive substring test through ToUpper, so a real name that merely contains the
    ''' letters, such as Trainer or Testa, is flagged as well.
    ''' </summary>
    Private Sub ValidateFirstName_Train(sender As Object, e As CustomValidationEventArgs)
        If FirstName.ToUpper.Contains("TEST") Or FirstName.ToUpper.Contains("TRAIN") Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_FNAME_TRAIN
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Carried without any validator; it is only trimmed.
    ''' </summary>
    Public ReadOnly Property MiddleInitial As String
        Get
            Return _middleInitial
        End Get
    End Property

    ''' <summary>
    ''' The last name needs at least two characters, one more than the first-name minimum.
    ''' </summary>
    <CustomValidator("ValidateLastName", ErrorLevel.IsWarning, 8, 71)>
    <CustomValidator("ValidateLastName_Train", ErrorLevel.IsWarning, 8, 71)>
    Public ReadOnly Property LastName As String
        Get
            Return _lastName
        End Get
    End Property


    ''' <summary>
    ''' A one-letter last name such as O fails, along with blanks and values longer than
    ''' FIELD_LEN_LAST_NAME.
    ''' </summary>
    Private Sub ValidateLastName(sender As Object, e As CustomValidationEventArgs)
        If (LastName.Length < 2) Or (LastName.Length > FIELD_LEN_LAST_NAME) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_LNAME
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Same TEST/TRAIN substring rule as the first name, applied to the last name.
    ''' </summary>
    Private Sub ValidateLastName_Train(sender As Object, e As CustomValidationEventArgs)
        If LastName.ToUpper.Contains("TEST") Or LastName.ToUpper.Contains("TRAIN") Then
            With e
                .IsValid = False
                .ErrorMessage = ERR_MSG_LNAME_TRAIN
                .LineNumber = LineNumber
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Sex is judged only when a date of birth is present.
    ''' </summary>
    <CustomValidator("ValidateSex", ErrorLevel.IsWarning, 9, 97)>
    Public ReadOnly Property Sex As String
        Get
            Return _sex
        End Get
    End Property

    ''' <summary>
    ''' Passes when DOB or Sex is blank; otherwise only the exact strings M, F or U pass, so a value
    ''' such as Male fails.
    ''' </summary>
    Private Sub ValidateSex(sender As Object, e As CustomValidationEventArgs)
        If Not String.IsNullOrEmpty(DOB) Then
            If Not String.IsNullOrEmpty(Sex) Then
                If (Sex <> "M") And (Sex <> "F") And (Sex <> "U") Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_SEX
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    ' Leaving here is required: falling through would reach the final e.IsValid =
                    ' True and erase the failure just recorded. The same early exit guards each
                    ' nested handler below.
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Four warning checks share the DOB column: it parses, is not after the monitoring end, shows
    ''' an age of at least 18 during the period, and shows an age of no more than 80 at its end.
    ''' </summary>
    <CustomValidator("ValidateDOB", ErrorLevel.IsWarning, 10, 99)>
    <CustomValidator("ValidateDOB_BeforeMonitoringPeriod", ErrorLevel.IsWarning, 10, 99)>
    <CustomValidator("ValidateDOB_Majority", ErrorLevel.IsWarning, 10, 99)>
    <CustomValidator("ValidateDOB_Age", ErrorLevel.IsWarning, 10, 99)>
    Public ReadOnly Property DOB As String
        Get
            Return _dob
        End Get
    End Property

    ''' <summary>
    ''' Parses DOB on first read only. The flag is set after the attempt even when parsing fails, so
    ''' a bad DOB is not reparsed for each validator; the validators treat a result equal to
    ''' DTM_MIN_VALUE as no usable date.
    ''' </summary>
    Private ReadOnly Property DOB_Date As Date
        Get
            If Not _converted_DOB Then
                If _dobDate = DTM_MIN_VALUE Then
                    ConvertsToDate(DOB, _dobDate)
                    _converted_DOB = True
                End If
            End If
            Return _dobDate
        End Get
    End Property

    ''' <summary>
    ''' A blank DOB passes; only text that is present but does not convert to a date is flagged.
    ''' </summary>
    Private Sub ValidateDOB(sender As Object, e As CustomValidationEventArgs)
        If Not String.IsNullOrEmpty(DOB) Then
            If DOB_Date = DTM_MIN_VALUE Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOB
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Flags a birth date later than the monitoring end date; a DOB equal to the end date passes.
    ''' </summary>
    Private Sub ValidateDOB_BeforeMonitoringPeriod(sender As Object, e As CustomValidationEventArgs)
        If Not String.IsNullOrEmpty(DOB) Then
            If DOB_Date > DTM_MIN_VALUE Then
                If DOB_Date > Me.MonitoringEndDate Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_DOB_MONPER
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Counts whole years of age: the reference year minus the birth year, less one if the birthday
    ''' has not come round yet. Example: DOB 2005-06-15 and end 2023-06-14 give 2023 - 2005 = 18,
    ''' but 2023-06-14 minus 18 years is 2005-06-14, which is before the DOB, so the age is 17 and a
    ''' warning follows.
    ''' </summary>
    Private Sub ValidateDOB_Majority(sender As Object, e As CustomValidationEventArgs)
        If Not String.IsNullOrEmpty(DOB) Then
            If DOB_Date > DTM_MIN_VALUE Then
                Dim ageAtEnd As Integer = Me.MonitoringEndDate.Year - DOB_Date.Year
                ' AddYears moves 29 February to 28 February in non-leap years, so someone born on
                ' 29 February only gains a year on 1 March. Example: DOB 2004-02-29 and end
                ' 2023-02-28 give 19, reduced to 18.
                If DOB_Date > Me.MonitoringEndDate.AddYears(-ageAtEnd) Then ageAtEnd -= 1
                ' The age at start uses the same method. When the start date did not convert, the
                ' value has no meaning and the test below ignores it.
                Dim ageAtStart As Integer = Me.MonitoringStartDate.Year - DOB_Date.Year
                If DOB_Date > Me.MonitoringStartDate.AddYears(-ageAtStart) Then ageAtStart -= 1
                ' No age check when the DOB is after the end date, which
                ' ValidateDOB_BeforeMonitoringPeriod reports instead; this also skips records
                ' whose end date did not convert.
                If DOB_Date <= Me.MonitoringEndDate Then
                    ' When start is on or before end, the age at start never exceeds the age at
                    ' end, so ageAtStart decides the result. The age at end matters only when the
                    ' dates are reversed or the start date is missing.
                    If (ageAtEnd < 18) Or (ageAtStart < 18 And Me.MonitoringStartDate > DTM_MIN_VALUE) Then
                        With e
                            .IsValid = False
                            .LineNumber = LineNumber
                            .ErrorMessage = ERR_MSG_DOB_MINOR
                            .PII = EmployeeID
                            .PII_Type = ID_Type
                            .FirstName = FirstName
                            .LastName = LastName
                        End With
                        Exit Sub
                    End If
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Warns when the age at monitoring end, computed as in ValidateDOB_Majority, is above 80;
    ''' exactly 80 passes. Example: DOB 1940-03-01 and end 2021-02-28 give 81 less 1 = 80, so no
    ''' warning, while an end of 2021-03-01 gives 81 and a warning. An end date that did not convert
    ''' yields an age that is not positive and passes.
    ''' </summary>
    Private Sub ValidateDOB_Age(sender As Object, e As CustomValidationEventArgs)
        If Not String.IsNullOrEmpty(DOB) Then
            If DOB_Date > DTM_MIN_VALUE Then
                Dim ageAtEnd As Integer = Me.MonitoringEndDate.Year - DOB_Date.Year
                If DOB_Date > Me.MonitoringEndDate.AddYears(-ageAtEnd) Then ageAtEnd -= 1
                If ageAtEnd > 80 Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_DOB_AGE
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Start-date checks are errors, not warnings: the date must parse, must not be before 1900 and
    ''' must not be after the prep date.
    ''' </summary>
    <CustomValidator("ValidateMonitoringStart", ErrorLevel.IsError, 11, 108)>
    <CustomValidator("ValidateMonitoringStart_1900", ErrorLevel.IsError, 11, 108)>
    <CustomValidator("ValidateMonitoringStart_PrepDate", ErrorLevel.IsError, 11, 108)>
    Public ReadOnly Property MonitoringStart As String
        Get
            Return _monitoringStart
        End Get
    End Property

    ''' <summary>
    ''' Same lazy parse and cache as DOB_Date. Being Friend, it can be read by other types in the
    ''' assembly.
    ''' </summary>
    Friend ReadOnly Property MonitoringStartDate As Date
        Get
            If Not _convertedStartDate Then
                If _monitoringStartDate = DTM_MIN_VALUE Then
                    ConvertsToDate(MonitoringStart, _monitoringStartDate)
                    _convertedStartDate = True
                End If
            End If
            Return _monitoringStartDate
        End Get
    End Property

    ''' <summary>
    ''' Any start text that does not convert fails here, since it leaves the cached date at
    ''' DTM_MIN_VALUE.
    ''' </summary>
    Private Sub ValidateMonitoringStart(sender As Object, e As CustomValidationEventArgs)
        If MonitoringStartDate = DTM_MIN_VALUE Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_MONSTART
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Skips unparsed dates so they are reported once, by ValidateMonitoringStart; a parsed year of
    ''' 1899 or earlier is an error.
    ''' </summary>
    Private Sub ValidateMonitoringStart_1900(sender As Object, e As CustomValidationEventArgs)
        If MonitoringStartDate > DTM_MIN_VALUE Then
            If MonitoringStartDate.Year < 1900 Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DATE_1900
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' A start after the prep date is an error; equal dates pass, and the check is skipped if
    ''' either date did not convert.
    ''' </summary>
    Private Sub ValidateMonitoringStart_PrepDate(sender As Object, e As CustomValidationEventArgs)
        If MonitoringStartDate > DTM_MIN_VALUE Then
            If PrepDateAsDate > DTM_MIN_VALUE Then
                If (MonitoringStartDate > PrepDateAsDate) Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_MONSTART_PREPDATE
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Five checks on the end column mix levels: a long period is only a warning, while a missing,
    ''' reversed, pre-1900 or post-prep end date is an error.
    ''' </summary>
    <CustomValidator("ValidateMonitoringEnd", ErrorLevel.IsError, 12, 117)>
    <CustomValidator("ValidateMonitoringPeriod_Duration", ErrorLevel.IsWarning, 12, 117)>
    <CustomValidator("ValidateMonitoringPeriod_DateOrder", ErrorLevel.IsError, 12, 117)>
    <CustomValidator("ValidateMonitoringEnd_PrepDate", ErrorLevel.IsError, 12, 117)>
    <CustomValidator("ValidateMonitoringEnd_1900", ErrorLevel.IsError, 12, 117)>
    Public ReadOnly Property MonitoringEnd As String
        Get
            Return _monitoringEnd
        End Get
    End Property

    ''' <summary>
    ''' Cached like MonitoringStartDate. Both age checks depend on it, so an end date that did not
    ''' convert leaves them passing.
    ''' </summary>
    Friend ReadOnly Property MonitoringEndDate As Date
        Get
            If Not _convertedEndDate Then
                If _monitoringEndDate = DTM_MIN_VALUE Then
                    ConvertsToDate(MonitoringEnd, _monitoringEndDate)
                    _convertedEndDate = True
                End If
            End If
            Return _monitoringEndDate
        End Get
    End Property

    ''' <summary>
    ''' The end date is required: text that does not convert is an error.
    ''' </summary>
    Private Sub ValidateMonitoringEnd(sender As Object, e As CustomValidationEventArgs)
        If MonitoringEndDate = DTM_MIN_VALUE Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_MONEND
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' DateDiff with DateInterval.Month counts month boundaries crossed, not full months. Example:
    ''' 2022-01-31 to 2023-03-01 gives 12 + 2 = 14 and warns, though the span is only just over 13
    ''' months, while 2022-01-01 to 2023-02-28 gives 13 and passes.
    ''' </summary>
    Private Sub ValidateMonitoringPeriod_Duration(sender As Object, e As CustomValidationEventArgs)
        ' Runs only for a strictly forward period of two parsed dates; reversed dates are left to
        ' ValidateMonitoringPeriod_DateOrder.
        If (MonitoringEndDate > DTM_MIN_VALUE) AndAlso (MonitoringStartDate > DTM_MIN_VALUE) AndAlso (MonitoringEndDate > MonitoringStartDate) Then
            If DateDiff(DateInterval.Month, MonitoringStartDate, MonitoringEndDate) > 13 Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_MONPER_DURATION
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Errors only when the end is strictly before the start; a period whose two dates are equal
    ''' passes, and missing dates are left to the required-date checks.
    ''' </summary>
    Private Sub ValidateMonitoringPeriod_DateOrder(sender As Object, e As CustomValidationEventArgs)
        If (MonitoringEndDate > DTM_MIN_VALUE) AndAlso (MonitoringStartDate > DTM_MIN_VALUE) Then
            If MonitoringEndDate < MonitoringStartDate Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_MONPER_DATE_ORDER
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Mirrors ValidateMonitoringStart_PrepDate for the end date: a period that ends after the prep
    ''' date is an error, and equal dates pass.
    ''' </summary>
    Private Sub ValidateMonitoringEnd_PrepDate(sender As Object, e As CustomValidationEventArgs)
        If MonitoringEndDate > DTM_MIN_VALUE Then
            If PrepDateAsDate > DTM_MIN_VALUE Then
                If (MonitoringEndDate > PrepDateAsDate) Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_MONEND_AFTER_PREPDATE
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Same pre-1900 rule as the start date, with the same shared message.
    ''' </summary>
    Private Sub ValidateMonitoringEnd_1900(sender As Object, e As CustomValidationEventArgs)
        If MonitoringEndDate > DTM_MIN_VALUE Then
            If MonitoringEndDate.Year < 1900 Then
                With e
                    .IsValid = False
                    .ErrorMessage = ERR_MSG_DATE_1900
                    .LineNumber = LineNumber
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' R passes both checks; E passes the error check but draws a warning from
    ''' ValidateReportType_Estimate; anything else, blank included, is an error.
    ''' </summary>
    <CustomValidator("ValidateReportType", ErrorLevel.IsError, 13, 126)>
    <CustomValidator("ValidateReportType_Estimate", ErrorLevel.IsWarning, 13, 126)>
    Public ReadOnly Property ReportType As String
        Get
            Return _reportType
        End Get
    End Property

    Private Sub ValidateReportType(sender As Object, e As CustomValidationEventArgs)
        If (ReportType <> "R") And (ReportType <> "E") Then
            With e
                .IsValid = False
                .ErrorMessage = ERR_MSG_REPTYPE
                .LineNumber = LineNumber
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Because this is a separate handler, an estimate can carry warning level while invalid codes
    ''' stay errors.
    ''' </summary>
    Private Sub ValidateReportType_Estimate(sender As Object, e As CustomValidationEventArgs)
        If ReportType = "E" Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_REPTYPE_EST
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Only R and P are accepted; blank fails as an error.
    ''' </summary>
    <CustomValidator("ValidateExposureType", ErrorLevel.IsError, 14, 128)>
    Public ReadOnly Property ExposureType As String
        Get
            Return _exposureType
        End Get
    End Property

    Private Sub ValidateExposureType(sender As Object, e As CustomValidationEventArgs)
        If (ExposureType <> "R") And (ExposureType <> "P") Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_EXTYPE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Has no validator of its own; it gates the EDEX handlers and picks between the plain and Rev2
    ''' variants of the TEDE and TODE code rules.
    ''' </summary>
    Public ReadOnly Property IsEDEX_Record As Boolean
        Get
            Return _isEDEXrecord
        End Get
    End Property

    ''' <summary>
    ''' EDEX checks apply only to EDEX records; on other records each EDEX handler reports valid
    ''' whatever the text holds.
    ''' </summary>
    <CustomValidator("ValidateEDEX", ErrorLevel.IsError, 15, 130)>
    <CustomValidator("ValidateEDEX_High", ErrorLevel.IsWarning, 15, 130)>
    <CustomValidator("ValidateEDEX_Decimals", ErrorLevel.IsWarning, 15, 130)>
    <CustomValidator("ValidateEDEX_MaxValue", ErrorLevel.IsError, 15, 130)>
    Public ReadOnly Property EDEX As String
        Get
            Return _edex
        End Get
    End Property

    ''' <summary>
    ''' ND and NR are accepted codes; any other value must be numeric and above zero, so 0, blank or
    ''' free text fail.
    ''' </summary>
    Private Sub ValidateEDEX(sender As Object, e As CustomValidationEventArgs)
        If IsEDEX_Record Then
            If (EDEX <> "ND") And (EDEX <> "NR") Then
                ' OrElse keeps CDec from running on text that IsDecimalNumber rejected, where it
                ' would throw InvalidCastException; the same guard appears in each numeric check
                ' below.
                If (Not (IsDecimalNumber(EDEX))) OrElse (CDec(EDEX) <= 0) Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_EDEX
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Warns from 5 up to 999.999; larger values go to ValidateEDEX_MaxValue as an error, so a
    ''' value is never both a high warning and a max error. Example: 4.999 passes, 5 warns, 1000
    ''' errors.
    ''' </summary>
    Private Sub ValidateEDEX_High(sender As Object, e As CustomValidationEventArgs)
        If IsEDEX_Record Then
            If IsDecimalNumber(EDEX) AndAlso CDec(EDEX) >= 5 AndAlso (CDec(EDEX) <= 999.999) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_EDEX_HIGH
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' The pattern allows optional digits followed by at most three decimal places, with at least
    ''' one digit after any point. Examples: 12.345 and .5 match; 12.3456 and 12. do not, and a
    ''' sign, exponent or grouping character also fails the pattern.
    ''' </summary>
    Private Sub ValidateEDEX_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsEDEX_Record Then
            If IsDecimalNumber(EDEX) Then
                If Not Regex.IsMatch(EDEX, "^(\d)*(\.\d{1,3})?$") Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Above 999.999 is an error; 999.999 itself passes here and is caught as high by
    ''' ValidateEDEX_High.
    ''' </summary>
    Private Sub ValidateEDEX_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If IsEDEX_Record Then
            If IsDecimalNumber(EDEX) AndAlso (CDec(EDEX) > 999.999) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' DDE uses the same validator arguments as EDEX but, unlike EDEX, is checked on every record
    ''' whatever the EDEX flag.
    ''' </summary>
    <CustomValidator("ValidateDDE", ErrorLevel.IsError, 15, 130)>
    <CustomValidator("ValidateDDE_High", ErrorLevel.IsWarning, 15, 130)>
    <CustomValidator("ValidateDDE_Decimals", ErrorLevel.IsWarning, 15, 130)>
    <CustomValidator("ValidateDDE_MaxValue", ErrorLevel.IsError, 15, 130)>
    Public ReadOnly Property DDE As String
        Get
            Return _dde
        End Get
    End Property

    ''' <summary>
    ''' Same ND/NR-or-positive rule as EDEX, so an EDEX record still needs DDE to be a code or a
    ''' positive number.
    ''' </summary>
    Private Sub ValidateDDE(sender As Object, e As CustomValidationEventArgs)
        If (DDE <> "ND") And (DDE <> "NR") Then
            If (Not (IsDecimalNumber(DDE))) OrElse (CDec(DDE) <= 0) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DDE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Same 5 to 999.999 warning band as EDEX, with its own message.
    ''' </summary>
    Private Sub ValidateDDE_High(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(DDE) AndAlso CDec(DDE) >= 5 AndAlso (CDec(DDE) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DDE_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Same three-decimal pattern as the other dose columns; codes and non-numeric text skip it.
    ''' </summary>
    Private Sub ValidateDDE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(DDE) Then
            If Not Regex.IsMatch(DDE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Values over 999.999 are errors; codes and non-numeric text are left to ValidateDDE.
    ''' </summary>
    Private Sub ValidateDDE_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(DDE) AndAlso (CDec(DDE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' LDE follows the usual dose-column pattern of base rule, high warning, decimals and maximum,
    ''' with a higher warning threshold.
    ''' </summary>
    <CustomValidator("ValidateLDE", ErrorLevel.IsError, 16, 139)>
    <CustomValidator("ValidateLDE_High", ErrorLevel.IsWarning, 16, 139)>
    <CustomValidator("ValidateLDE_Decimals", ErrorLevel.IsWarning, 16, 139)>
    <CustomValidator("ValidateLDE_MaxValue", ErrorLevel.IsError, 16, 139)>
    Public ReadOnly Property LDE As String
        Get
            Return _lde
        End Get
    End Property

    Private Sub ValidateLDE(sender As Object, e As CustomValidationEventArgs)
        If (LDE <> "ND") And (LDE <> "NR") Then
            If (Not (IsDecimalNumber(LDE))) OrElse (CDec(LDE) <= 0) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_LDE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' The warning threshold is 15 here, against 5 for EDEX, DDE, CEDE and TEDE: 14.999 passes and
    ''' 15 warns.
    ''' </summary>
    Private Sub ValidateLDE_High(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(LDE)) AndAlso (CDec(LDE) >= 15) AndAlso (CDec(LDE) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_LDE_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Decimals are checked only for numeric text, so ND or NR never reach the pattern.
    ''' </summary>
    Private Sub ValidateLDE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(LDE) Then
            If Not Regex.IsMatch(LDE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateLDE_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(LDE)) AndAlso (CDec(LDE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Both SDE columns warn from 50 and error above 999.999.
    ''' </summary>
    <CustomValidator("ValidateSDE_WB", ErrorLevel.IsError, 17, 148)>
    <CustomValidator("ValidateSDE_WB_High", ErrorLevel.IsWarning, 17, 148)>
    <CustomValidator("ValidateSDE_WB_Decimals", ErrorLevel.IsWarning, 17, 148)>
    <CustomValidator("ValidateSDE_WB_MaxValue", ErrorLevel.IsError, 17, 148)>
    Public ReadOnly Property SDE_WB As String
        Get
            Return _sdewb
        End Get
    End Property

    ''' <summary>
    ''' ND, NR or a positive number pass; zero and blank fail as errors.
    ''' </summary>
    Private Sub ValidateSDE_WB(sender As Object, e As CustomValidationEventArgs)
        If (SDE_WB <> "ND") And (SDE_WB <> "NR") Then
            If (Not (IsDecimalNumber(SDE_WB))) OrElse (CDec(SDE_WB) <= 0) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_SDE_WB
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Example: 49.999 passes, 50 and 999.999 warn, and 1000 moves to the max-value error.
    ''' </summary>
    Private Sub ValidateSDE_WB_High(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(SDE_WB)) AndAlso (CDec(SDE_WB) >= 50) AndAlso (CDec(SDE_WB) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_SDE_WB_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateSDE_WB_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(SDE_WB) Then
            If Not Regex.IsMatch(SDE_WB, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateSDE_WB_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(SDE_WB)) AndAlso (CDec(SDE_WB) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    <CustomValidator("ValidateSDE_ME", ErrorLevel.IsError, 18, 157)>
    <CustomValidator("ValidateSDE_ME_High", ErrorLevel.IsWarning, 18, 157)>
    <CustomValidator("ValidateSDE_ME_Decimals", ErrorLevel.IsWarning, 18, 157)>
    <CustomValidator("ValidateSDE_ME_MaxValue", ErrorLevel.IsError, 18, 157)>
    Public ReadOnly Property SDE_ME As String
        Get
            Return _sdeme
        End Get
    End Property

    ''' <summary>
    ''' Same rules as SDE_WB, applied to SDE_ME with its own messages.
    ''' </summary>
    Private Sub ValidateSDE_ME(sender As Object, e As CustomValidationEventArgs)
        If (SDE_ME <> "ND") And (SDE_ME <> "NR") Then
            If (Not (IsDecimalNumber(SDE_ME))) OrElse (CDec(SDE_ME) <= 0) Then
                With e
                    .IsValid = False
                    .ErrorMessage = ERR_MSG_SDE_ME
                    .LineNumber = LineNumber
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateSDE_ME_High(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(SDE_ME)) AndAlso (CDec(SDE_ME) >= 50) AndAlso (CDec(SDE_ME) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_SDE_ME_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateSDE_ME_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(SDE_ME) Then
            If Not Regex.IsMatch(SDE_ME, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateSDE_ME_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(SDE_ME)) AndAlso (CDec(SDE_ME) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Besides its own range checks, CEDE is linked to CDE on the same record and to intake records
    ''' for the same person in the parent file. The two intake validators pass 0, 0 where the other
    ''' CEDE validators pass 19, 166.
    ''' </summary>
    <CustomValidator("ValidateCEDE", ErrorLevel.IsError, 19, 166)>
    <CustomValidator("ValidateCEDE_CDE", ErrorLevel.IsWarning, 19, 166)>
    <CustomValidator("ValidateCEDE_High", ErrorLevel.IsWarning, 19, 166)>
    <CustomValidator("ValidateCEDE_Decimals", ErrorLevel.IsWarning, 19, 166)>
    <CustomValidator("ValidateCEDE_Max", ErrorLevel.IsError, 19, 166)>
    <CustomValidator("ValidateCEDE_HasIntake", ErrorLevel.IsWarning, 0, 0)>
    <CustomValidator("ValidateIntakeHasCEDE", ErrorLevel.IsError, 0, 0)>
    Public ReadOnly Property CEDE As String
        Get
            Return _cede
        End Get
    End Property

    Private Sub ValidateCEDE(sender As Object, e As CustomValidationEventArgs)
        If (CEDE <> "ND") And (CEDE <> "NR") Then
            If (Not (IsDecimalNumber(CEDE))) OrElse (CDec(CEDE) <= 0) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_CEDE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Warns when CEDE is at least 1 and CDE is neither ND, NR nor a positive number. Example: CEDE
    ''' 2 with CDE NC or 0 warns, since NC is not in the code list here; CEDE 0.5 never warns
    ''' whatever CDE holds.
    ''' </summary>
    Private Sub ValidateCEDE_CDE(sender As Object, e As CustomValidationEventArgs)
        Dim isNumericCEDE As Boolean = (IsDecimalNumber(CEDE)) AndAlso (CDec(CEDE) >= 1)
        Dim isNumericCDE As Boolean = (IsDecimalNumber(CDE)) AndAlso (CDec(CDE) > 0)
        Dim cdeIsNonNumericCode As Boolean = (CDE = "ND") OrElse (CDE = "NR")
        If (isNumericCEDE AndAlso Not (cdeIsNonNumericCode)) AndAlso (Not (isNumericCDE)) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_CEDE_CDE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Same 5 to 999.999 warning band as EDEX and TEDE.
    ''' </summary>
    Private Sub ValidateCEDE_High(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CEDE) AndAlso CDec(CEDE) >= 5 AndAlso (CDec(CEDE) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_CEDE_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateCEDE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CEDE) Then
            If Not Regex.IsMatch(CEDE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateCEDE_Max(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CEDE) AndAlso (CDec(CEDE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' For a positive CEDE, looks for an intake record in the parent file with the same employee
    ''' ID, ID type and primary license; finding none raises a warning.
    ''' </summary>
    Private Sub ValidateCEDE_HasIntake(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CEDE) AndAlso (CDec(CEDE) > 0) Then
            Dim intakes = (From r In Me.ParentFile.Form5Records Where r.RecordType = "I").Cast(Of Form5Record_Intake)()
            Dim empID As String = Me.EmployeeID
            Dim idType As String = Me.ID_Type
            Dim license As String = Me.PrimaryLicense
            ' All three keys must match; FirstOrDefault stops at the first hit, so duplicate
            ' intake records do not change the result.
            Dim matchingIntake = intakes.FirstOrDefault(Function(i) i.EmployeeID = empID AndAlso i.ID_Type = idType AndAlso i.PrimaryLicense = license)
            If matchingIntake Is Nothing Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_CEDE_NO_INTAKE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' The converse of ValidateCEDE_HasIntake: when CEDE is not a positive number (blank, ND, NR,
    ''' zero or text), an intake record for the same person is an error. For any one record at most
    ''' one of the two handlers can fail, because both split on the same positive-CEDE test.
    ''' </summary>
    Private Sub ValidateIntakeHasCEDE(sender As Object, e As CustomValidationEventArgs)
        If Not (IsDecimalNumber(CEDE)) OrElse (CDbl(CEDE) <= 0) Then
            Dim intakes = (From r In Me.ParentFile.Form5Records Where r.RecordType = "I").Cast(Of Form5Record_Intake)()
            Dim empID As String = Me.EmployeeID
            Dim idType As String = Me.ID_Type
            Dim license As String = Me.PrimaryLicense
            Dim matchingIntake = intakes.FirstOrDefault(Function(i) i.EmployeeID = empID AndAlso i.ID_Type = idType AndAlso i.PrimaryLicense = license)
            ' Here a match is the failure case, the opposite of ValidateCEDE_HasIntake.
            If matchingIntake IsNot Nothing Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_INTAKE_NO_CEDE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' CDE adds NC to the accepted codes, and NC must be paired with NC in TODE.
    ''' </summary>
    <CustomValidator("ValidateCDE", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateCDE_NC", ErrorLevel.IsError, 20, 175)>
    <CustomValidator("ValidateCDE_High", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateCDE_Decimals", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateCDE_MaxValue", ErrorLevel.IsError, 20, 175)>
    Public ReadOnly Property CDE As String
        Get
            Return _cde
        End Get
    End Property

    ''' <summary>
    ''' ND, NR and NC pass; other text must be a positive number, though, unlike EDEX, DDE, LDE, the
    ''' SDE columns and CEDE, a failure here is only a warning.
    ''' </summary>
    Private Sub ValidateCDE(sender As Object, e As CustomValidationEventArgs)
        If (CDE <> "ND") And (CDE <> "NR") And (CDE <> "NC") Then
            If (Not (IsDecimalNumber(CDE))) OrElse (CDec(CDE) <= 0) Then
                With e
                    .IsValid = False
                    .ErrorMessage = ERR_MSG_CDE
                    .LineNumber = LineNumber
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' NC in CDE without NC in TODE is an error; ValidateTODE_NC checks the reverse pairing, so
    ''' together they require NC in both columns or in neither.
    ''' </summary>
    Private Sub ValidateCDE_NC(sender As Object, e As CustomValidationEventArgs)
        If (CDE = "NC") And (TODE <> "NC") Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_CDE_NC
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' CDE warns from 50, like the SDE columns, not from 5.
    ''' </summary>
    Private Sub ValidateCDE_High(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(CDE)) AndAlso (CDec(CDE) >= 50) AndAlso (CDec(CDE) <= 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_CDE_HIGH
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateCDE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CDE) Then
            If Not Regex.IsMatch(CDE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateCDE_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(CDE) AndAlso (CDec(CDE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' TEDE has basic and range checks, a sum check whose parts depend on the EDEX flag, and four
    ''' ND/NR combination rules in two variants. The plain variants run on EDEX records and the Rev2
    ''' variants on the others, so each record effectively gets one set of four.
    ''' </summary>
    <CustomValidator("ValidateTEDE", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_High", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_Sum", ErrorLevel.IsError, 21, 184)>
    <CustomValidator("ValidateTEDE_Sum_EDEX", ErrorLevel.IsError, 21, 184)>
    <CustomValidator("ValidateTEDE_Decimals", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_MaxValue", ErrorLevel.IsError, 21, 184)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_1", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_2", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_3", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_4", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_1_Rev2", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_2_Rev2", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_3_Rev2", ErrorLevel.IsWarning, 20, 175)>
    <CustomValidator("ValidateTEDE_NR_ND_Math_4_Rev2", ErrorLevel.IsWarning, 20, 175)>
    Public ReadOnly Property TEDE As String
        Get
            Return _tede
        End Get
    End Property

    ''' <summary>
    ''' ND and NR pass; otherwise a positive number is required, reported as a warning.
    ''' </summary>
    Private Sub ValidateTEDE(sender As Object, e As CustomValidationEventArgs)
        If (TEDE <> "ND") And (TEDE <> "NR") Then
            If (Not (IsDecimalNumber(TEDE))) OrElse (CDec(TEDE) <= 0) Then
                With e
                    .IsValid = False
                    .ErrorMessage = ERR_MSG_TEDE
                    .LineNumber = LineNumber
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateTEDE_High(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(TEDE)) AndAlso (CDec(TEDE) >= 5) AndAlso (CDec(TEDE) <= 999.999) Then
            With e
                .IsValid = False
                .ErrorMessage = ERR_MSG_TEDE_HIGH
                .LineNumber = LineNumber
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' On EDEX records, checks TEDE = EDEX + CEDE with exact Decimal equality, counting any
    ''' non-numeric part as 0.
    ''' </summary>
    Private Sub ValidateTEDE_Sum_EDEX(sender As Object, e As CustomValidationEventArgs)
        If (Me.IsEDEX_Record) Then
            ' And binds tighter than OrElse, so the test reads: TEDE is numeric, or TEDE is ND or
            ' NR and at least one of EDEX and CEDE is numeric. A code TEDE with two code parts is
            ' left to the ND/NR rules.
            If (IsDecimalNumber(TEDE)) OrElse ((TEDE = "ND") Or (TEDE = "NR")) And ((IsDecimalNumber(EDEX)) OrElse (IsDecimalNumber(CEDE))) Then
                ' If yields either the text or the integer 0 as Object, and CDec turns both into
                ' Decimal. Example: EDEX 1.2, CEDE ND and TEDE 1.2 give 1.2 = 1.2 + 0 and pass;
                ' TEDE ND with EDEX 0.4 compares 0 to 0.4 and fails.
                Dim tedeValue As Decimal = CDec(If(IsDecimalNumber(TEDE), TEDE, 0))
                Dim edexValue As Decimal = CDec(If(IsDecimalNumber(EDEX), EDEX, 0))
                Dim cedeValue As Decimal = CDec(If(IsDecimalNumber(CEDE), CEDE, 0))
                Dim sum As Decimal = (edexValue + cedeValue)
                ' There is no tolerance: EDEX 0.333 and CEDE 0.333 need TEDE 0.666 exactly, and
                ' 0.67 fails.
                If tedeValue <> sum Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_SUM_EDEX
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' The non-EDEX counterpart: TEDE must equal DDE + CEDE under the same precedence and
    ''' zero-for-codes rules.
    ''' </summary>
    Private Sub ValidateTEDE_Sum(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (IsDecimalNumber(TEDE)) OrElse ((TEDE = "ND") Or (TEDE = "NR")) And ((IsDecimalNumber(DDE)) OrElse (IsDecimalNumber(CEDE))) Then
                Dim tedeValue As Decimal = CDec(If(IsDecimalNumber(TEDE), TEDE, 0))
                Dim ddeValue As Decimal = CDec(If(IsDecimalNumber(DDE), DDE, 0))
                Dim cedeValue As Decimal = CDec(If(IsDecimalNumber(CEDE), CEDE, 0))
                Dim sum As Decimal = (ddeValue + cedeValue)
                ' Decimal compares by value, so DDE 0.8, CEDE 0.2 and TEDE 1.0 pass even though
                ' the text 1.0 differs from 1.
                If tedeValue <> sum Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_SUM
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTEDE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(TEDE) Then
            If Not Regex.IsMatch(TEDE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateTEDE_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(TEDE) AndAlso (CDec(TEDE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Code arithmetic for EDEX records: with EDEX ND and CEDE NR, TEDE must be ND. Across the four
    ''' handlers, ND in either part makes the total ND, and only NR in both parts makes it NR.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_1(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (EDEX = "ND") AndAlso (CEDE = "NR") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_1
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' EDEX NR with CEDE ND: TEDE must also be ND.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_2(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (EDEX = "NR") AndAlso (CEDE = "ND") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Both parts ND: TEDE must be ND.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_3(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (EDEX = "ND") AndAlso (CEDE = "ND") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_3
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Both parts NR: the only case where TEDE must be NR.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_4(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (EDEX = "NR") AndAlso (CEDE = "NR") Then
                If TEDE <> "NR" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_4
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' The Rev2 handlers repeat the four code rules on non-EDEX records, with DDE in place of EDEX
    ''' and their own messages.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_1_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "ND") AndAlso (CEDE = "NR") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_1_REV2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTEDE_NR_ND_Math_2_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "NR") AndAlso (CEDE = "ND") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_2_REV2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTEDE_NR_ND_Math_3_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "ND") AndAlso (CEDE = "ND") Then
                If TEDE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_3_REV2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Both parts NR yields NR, as in the EDEX variant.
    ''' </summary>
    Private Sub ValidateTEDE_NR_ND_Math_4_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "NR") AndAlso (CEDE = "NR") Then
                If TEDE <> "NR" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TEDE_NR_ND_MATH_4_REV2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' TODE's parts are DDE and CDE; unlike TEDE, both its sum check and its code rules use DDE
    ''' whatever the EDEX flag.
    ''' </summary>
    <CustomValidator("ValidateTODE", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_NC", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_Decimals", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_MaxValue", ErrorLevel.IsError, 22, 193)>
    <CustomValidator("ValidateTODE_Sum", ErrorLevel.IsError, 22, 193)>
    <CustomValidator("ValidateTODE_NR_ND_Math_1", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_NR_ND_Math_1_Rev2", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTODE_NR_ND_Math_2", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_NR_ND_Math_2_Rev2", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTODE_NR_ND_Math_3", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_NR_ND_Math_3_Rev2", ErrorLevel.IsWarning, 21, 184)>
    <CustomValidator("ValidateTODE_NR_ND_Math_4", ErrorLevel.IsWarning, 22, 193)>
    <CustomValidator("ValidateTODE_NR_ND_Math_4_Rev2", ErrorLevel.IsWarning, 21, 184)>
    Public ReadOnly Property TODE As String
        Get
            Return _tode
        End Get
    End Property

    ''' <summary>
    ''' ND, NR and NC pass; other text must be a positive number.
    ''' </summary>
    Private Sub ValidateTODE(sender As Object, e As CustomValidationEventArgs)
        If (TODE <> "ND") And (TODE <> "NR") And (TODE <> "NC") Then
            If (Not (IsDecimalNumber(TODE))) OrElse (CDec(TODE) <= 0) Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_TODE
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' The reverse of ValidateCDE_NC, but at warning level where the CDE side is an error.
    ''' </summary>
    Private Sub ValidateTODE_NC(sender As Object, e As CustomValidationEventArgs)
        If (TODE = "NC") And (CDE <> "NC") Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_TODE_NC
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateTODE_Decimals(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(TODE) Then
            If Not Regex.IsMatch(TODE, "^(\d)*(\.\d{1,3})?$") Then
                With e
                    .IsValid = False
                    .LineNumber = LineNumber
                    .ErrorMessage = ERR_MSG_DOSE_DECIMALS
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    Private Sub ValidateTODE_MaxValue(sender As Object, e As CustomValidationEventArgs)
        If IsDecimalNumber(TODE) AndAlso (CDec(TODE) > 999.999) Then
            With e
                .IsValid = False
                .LineNumber = LineNumber
                .ErrorMessage = ERR_MSG_DOSE_MAX_VALUE
                .PII = EmployeeID
                .PII_Type = ID_Type
                .FirstName = FirstName
                .LastName = LastName
            End With
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' Checks TODE = DDE + CDE on all records, with the same precedence as the TEDE sums. NC in
    ''' TODE is neither numeric nor ND/NR, so NC rows skip the sum. Example: DDE 0.1, CDE 0.25 and
    ''' TODE 0.35 pass; TODE NR with DDE 0.1 compares 0 to 0.1 and fails.
    ''' </summary>
    Private Sub ValidateTODE_Sum(sender As Object, e As CustomValidationEventArgs)
        If (IsDecimalNumber(TODE)) OrElse ((TODE = "ND") Or (TODE = "NR")) And ((IsDecimalNumber(DDE)) OrElse (IsDecimalNumber(CDE))) Then
            Dim todeValue As Decimal = CDec(If(IsDecimalNumber(TODE), TODE, 0))
            Dim ddeValue As Decimal = CDec(If(IsDecimalNumber(DDE), DDE, 0))
            Dim cdeValue As Decimal = CDec(If(IsDecimalNumber(CDE), CDE, 0))
            Dim sum As Decimal = (ddeValue + cdeValue)
            ' Decimal comparison is by value, so a TODE of 0.350 equals a sum of 0.35.
            If todeValue <> sum Then
                ' LineNumber is set just before the With block rather than inside it; the effect
                ' on e is the same as in the other handlers.
                e.LineNumber = LineNumber
                With e
                    .IsValid = False
                    .ErrorMessage = ERR_MSG_TODE_SUM
                    .PII = EmployeeID
                    .PII_Type = ID_Type
                    .FirstName = FirstName
                    .LastName = LastName
                End With
            Else
                e.IsValid = True
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    ''' <summary>
    ''' The plain variants run on EDEX records and the Rev2 variants on the rest, with identical
    ''' conditions and messages, so every record gets exactly one copy of each TODE code rule. Here
    ''' DDE NR with CDE ND requires TODE ND.
    ''' </summary>
    Private Sub ValidateTODE_NR_ND_Math_1(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (DDE = "NR") AndAlso (CDE = "ND") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_1
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTODE_NR_ND_Math_1_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "NR") AndAlso (CDE = "ND") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_1
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' DDE ND with CDE NR also requires TODE ND.
    ''' </summary>
    Private Sub ValidateTODE_NR_ND_Math_2(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (DDE = "ND") AndAlso (CDE = "NR") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTODE_NR_ND_Math_2_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "ND") AndAlso (CDE = "NR") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_2
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Both parts ND requires TODE ND.
    ''' </summary>
    Private Sub ValidateTODE_NR_ND_Math_3(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (DDE = "ND") AndAlso (CDE = "ND") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_3
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    Private Sub ValidateTODE_NR_ND_Math_3_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "ND") AndAlso (CDE = "ND") Then
                If TODE <> "ND" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_3
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Both parts NR is the one combination that requires TODE NR.
    ''' </summary>
    Private Sub ValidateTODE_NR_ND_Math_4(sender As Object, e As CustomValidationEventArgs)
        If Me.IsEDEX_Record Then
            If (DDE = "NR") AndAlso (CDE = "NR") Then
                If TODE <> "NR" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_4
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

    ''' <summary>
    ''' Non-EDEX copy of the NR/NR rule, reusing ERR_MSG_TODE_NR_ND_MATH_4.
    ''' </summary>
    Private Sub ValidateTODE_NR_ND_Math_4_Rev2(sender As Object, e As CustomValidationEventArgs)
        If Not (Me.IsEDEX_Record) Then
            If (DDE = "NR") AndAlso (CDE = "NR") Then
                If TODE <> "NR" Then
                    With e
                        .IsValid = False
                        .LineNumber = LineNumber
                        .ErrorMessage = ERR_MSG_TODE_NR_ND_MATH_4
                        .PII = EmployeeID
                        .PII_Type = ID_Type
                        .FirstName = FirstName
                        .LastName = LastName
                    End With
                    Exit Sub
                End If
            End If
        End If
        e.IsValid = True
    End Sub

#End Region

End Class
