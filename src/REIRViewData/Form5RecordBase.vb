' Defines the shared fields and checks for Form 5 record lines: an employee ID, its ID type, a
' primary license and a preparation date, each cleaned of NUL padding and surrounding spaces when
' constructed. Each public property carries CustomValidator attributes whose strings match the
' private handler methods below, so a handler and its attribute must be renamed together. Every
' handler fills the CustomValidationEventArgs it is given: IsValid, and on failure a message, the
' record's line number, the employee ID and ID type, plus first and last name when the record is a
' Form5Record_Dose. The preparation date is converted to a Date once, on first use, and that
' cached value is shared by the three date checks. Subclasses supply only RecordType and their own
' fields.
Imports System.Text.RegularExpressions
Imports REIRView.Data.Validation

Public MustInherit Class Form5RecordBase
    Inherits DataRowBase

#Region "Fields"

    Private _parentFile As SubmittedFile
    Private _employeeID As String = String.Empty
    Private _idType As String = String.Empty
    Private _primaryLicense As String = String.Empty
    Private _preparationDate As String = String.Empty
    ''' <summary>
    ''' Cached result of converting _preparationDate; it stays at its default until PrepDateAsDate
    ''' first runs.
    ''' </summary>
    Private _prepDateAsDate As Date
    ''' <summary>
    ''' Set after the first conversion attempt so that a date that fails to convert is not converted
    ''' again on later reads.
    ''' </summary>
    Private _convertedPrepDate As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Every string argument must be non-Nothing, because Trim is called on each. NULs are trimmed
    ''' before spaces because Trim() does not treat Chr(0) as white space: "AB  " followed by two
    ''' NULs becomes "AB  " and then "AB", while the reverse order would keep the trailing spaces.
    ''' </summary>
    Protected Sub New(parent As SubmittedFile, lineNum As Integer, employeeID As String, idType As String, primaryLicense As String, _
        prepDate As String)
        MyBase.New(lineNum)
        _parentFile = parent
        _employeeID = employeeID.Trim(Chr(0)).Trim
        _idType = idType.Trim(Chr(0)).Trim
        _primaryLicense = primaryLicense.Trim(Chr(0)).Trim
        _preparationDate = prepDate.Trim(Chr(0)).Trim
    End Sub

#End Region

#Region "Properties And Methods"

    Public MustOverride ReadOnly Property RecordType As String

    Protected ReadOnly Property ParentFile() As SubmittedFile
        Get
            Return _parentFile
        End Get
    End Property

    ''' <summary>
    ''' Each listed handler runs as a separate check, so one bad ID can produce several results; an
    ''' empty ID fails both the pattern check and the length check.
    ''' </summary>
    <Validation.CustomValidator("ValidateEmployeeID", ErrorLevel.IsWarning, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_Length", ErrorLevel.IsWarning, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_CSI", ErrorLevel.IsError, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_SSN", ErrorLevel.IsError, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_SSN_F3", ErrorLevel.IsError, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_SSN_M2", ErrorLevel.IsError, 1, 1),
     Validation.CustomValidator("ValidateEmployeeID_SSN_L4", ErrorLevel.IsError, 1, 1)>
    Public ReadOnly Property EmployeeID() As String
        Get
            Return _employeeID
        End Get
    End Property
    Private Sub ValidateEmployeeID(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Accepts one or more ASCII letters or digits only, so an empty ID, inner spaces or
        ' punctuation such as "12-34" fail.
        If Not Regex.IsMatch(_employeeID, "^[A-Za-z0-9]+$") Then
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_EMPID
            e.LineNumber = Me.LineNumber
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            ' Only the Form5Record_Dose subtype adds names; other subclasses report the ID and ID
            ' type alone.
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateEmployeeID_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' At least 3 characters and no more than FIELD_LEN_EMPLOYEE_ID; "A1" fails as too short.
        If _employeeID.Length < 3 OrElse _employeeID.Length > FIELD_LEN_EMPLOYEE_ID Then
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_EMPID_LENGTH
            e.LineNumber = Me.LineNumber
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateEmployeeID_CSI(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Runs only when the ID type is CSI, and then requires exactly nine digits: "12345678A"
        ' fails, and any ID under another type passes this check.
        If ID_Type = "CSI" AndAlso (_employeeID.Length <> 9 OrElse Not Utility.ContainsOnlyNumbers(_employeeID)) Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_EMPID_CSI
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateEmployeeID_SSN(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Same nine-digit rule as the CSI check, applied to SSN IDs; it is the only check that
        ' reports a malformed SSN.
        If ID_Type = "SSN" AndAlso (_employeeID.Length <> 9 OrElse Not Utility.ContainsOnlyNumbers(_employeeID)) Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_EMPID_SSN
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateEmployeeID_SSN_F3(sender As Object, e As Validation.CustomValidationEventArgs)
        ' The three part checks below run only on a well-formed nine-digit SSN and pass everything
        ' else, so a malformed SSN is reported once, by ValidateEmployeeID_SSN, rather than again
        ' for each part.
        If ID_Type = "SSN" AndAlso EmployeeID.Length = 9 AndAlso Utility.ContainsOnlyNumbers(EmployeeID) Then
            ' sender is typed Object, so CharNumber is read through late binding; it is the start
            ' position to which each part check adds the offset of its part.
            Dim charNum As Integer = sender.CharNumber

            ' Digits 1 to 3; "000123456" fails here and the error points at the start of the ID.
            Dim firstThree As String = _employeeID.Substring(0, 3)
            If firstThree = "000" Then
                e.IsValid = False
                e.CharNumber = charNum
                e.LineNumber = Me.LineNumber
                e.ErrorMessage = ERR_MSG_EMPID_SSN_F3
                e.PII = Me.EmployeeID
                e.PII_Type = Me.ID_Type
                If TypeOf Me Is Form5Record_Dose Then
                    e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                    e.LastName = DirectCast(Me, Form5Record_Dose).LastName
                End If
                Return
            End If
        End If
        e.IsValid = True
    End Sub
    Private Sub ValidateEmployeeID_SSN_M2(sender As Object, e As Validation.CustomValidationEventArgs)
        If ID_Type = "SSN" AndAlso EmployeeID.Length = 9 AndAlso Utility.ContainsOnlyNumbers(EmployeeID) Then
            Dim charNum As Integer = sender.CharNumber

            ' Digits 4 and 5; for "123004567" the middle pair is "00", so the error is placed at
            ' charNum + 3.
            Dim middleTwo As String = _employeeID.Substring(3, 2)
            If middleTwo = "00" Then
                e.IsValid = False
                e.CharNumber = charNum + 3
                e.LineNumber = Me.LineNumber
                e.ErrorMessage = ERR_MSG_EMPID_SSN_M2
                e.PII = Me.EmployeeID
                e.PII_Type = Me.ID_Type
                If TypeOf Me Is Form5Record_Dose Then
                    e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                    e.LastName = DirectCast(Me, Form5Record_Dose).LastName
                End If
                Return
            End If
        End If
        e.IsValid = True
    End Sub
    Private Sub ValidateEmployeeID_SSN_L4(sender As Object, e As Validation.CustomValidationEventArgs)
        If ID_Type = "SSN" AndAlso EmployeeID.Length = 9 AndAlso Utility.ContainsOnlyNumbers(EmployeeID) Then
            Dim charNum As Integer = sender.CharNumber

            ' Digits 6 to 9; for "123450000" the last four are "0000", so the error is placed at
            ' charNum + 5.
            Dim lastFour As String = _employeeID.Substring(5, 4)
            If lastFour = "0000" Then
                e.IsValid = False
                e.CharNumber = charNum + 5
                e.LineNumber = Me.LineNumber
                e.ErrorMessage = ERR_MSG_EMPID_SSN_L4
                e.PII = Me.EmployeeID
                e.PII_Type = Me.ID_Type
                If TypeOf Me Is Form5Record_Dose Then
                    e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                    e.LastName = DirectCast(Me, Form5Record_Dose).LastName
                End If
                Return
            End If
        End If
        e.IsValid = True
    End Sub

    <Validation.CustomValidator("ValidateID_Type", ErrorLevel.IsWarning, 2, 14)>
    Public ReadOnly Property ID_Type() As String
        Get
            Return _idType
        End Get
    End Property
    Private Sub ValidateID_Type(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Exactly seven codes are accepted; any other value, including an empty one, fails.
        If _idType <> "SSN" And _idType <> "PPN" And _idType <> "CSI" _
            And _idType <> "WPN" And _idType <> "IND" And _idType <> "PAD" And _idType <> "OTH" Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_IDTYPE
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidatePrimaryLicense", ErrorLevel.IsWarning, 3, 18),
     Validation.CustomValidator("ValidatePrimaryLicense_Length", ErrorLevel.IsWarning, 3, 18)>
    Public ReadOnly Property PrimaryLicense() As String
        Get
            Return _primaryLicense
        End Get
    End Property
    Private Sub ValidatePrimaryLicense(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Like the employee ID pattern, but a hyphen is also allowed, so "AB-1234" passes and "AB
        ' 1234" fails.
        If Not Regex.IsMatch(_primaryLicense, "^[A-Za-z0-9-]+$") Then
            e.ErrorMessage = ERR_MSG_LICENSE
            e.LineNumber = Me.LineNumber
            e.IsValid = False
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePrimaryLicense_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Between 3 and FIELD_LEN_LICENSE_NOS characters after trimming.
        If _primaryLicense.Length < 3 OrElse _primaryLicense.Length > FIELD_LEN_LICENSE_NOS Then
            e.ErrorMessage = ERR_MSG_LICENSE_LENGTH
            e.LineNumber = Me.LineNumber
            e.IsValid = False
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidatePreparationDate", ErrorLevel.IsWarning, 4, 32),
     Validation.CustomValidator("ValidatePreparationDate_1900", ErrorLevel.IsWarning, 4, 32),
     Validation.CustomValidator("ValidatePreparationDate_Today", ErrorLevel.IsError, 4, 32)>
    Public ReadOnly Property PreparationDate() As String
        Get
            Return _preparationDate
        End Get
    End Property
    ''' <summary>
    ''' Converts lazily; each date handler reads this property instead of parsing PreparationDate
    ''' itself.
    ''' </summary>
    Protected ReadOnly Property PrepDateAsDate() As Date
        Get
            ' The field is handed to Utility.ConvertsToDate as the conversion target, and the flag
            ' keeps a failed conversion from running again on each of the three date checks.
            If Not _convertedPrepDate AndAlso _prepDateAsDate = Utility.DTM_MIN_VALUE Then
                Utility.ConvertsToDate(PreparationDate, _prepDateAsDate)
                _convertedPrepDate = True
            End If
            Return _prepDateAsDate
        End Get
    End Property
    Private Sub ValidatePreparationDate(sender As Object, e As Validation.CustomValidationEventArgs)
        ' A value still equal to Utility.DTM_MIN_VALUE is reported as an unreadable preparation
        ' date.
        If PrepDateAsDate = Utility.DTM_MIN_VALUE Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_PREP_DATE
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePreparationDate_Today(sender As Object, e As Validation.CustomValidationEventArgs)
        ' The first test skips dates that did not convert, so an unreadable date yields only the
        ' ERR_MSG_PREP_DATE result; a readable date one day after Today fails.
        If PrepDateAsDate > Utility.DTM_MIN_VALUE AndAlso PrepDateAsDate > Today Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_PREP_DATE_TODAY
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePreparationDate_1900(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Same guard as the Today check; a converted date of 31 Dec 1899 fails and 1 Jan 1900
        ' passes.
        If PrepDateAsDate > Utility.DTM_MIN_VALUE AndAlso PrepDateAsDate.Year < 1900 Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_DATE_1900
            e.PII = Me.EmployeeID
            e.PII_Type = Me.ID_Type
            If TypeOf Me Is Form5Record_Dose Then
                e.FirstName = DirectCast(Me, Form5Record_Dose).FirstName
                e.LastName = DirectCast(Me, Form5Record_Dose).LastName
            End If
        Else
            e.IsValid = True
        End If
    End Sub

#End Region

End Class
