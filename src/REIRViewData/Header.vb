' Holds the header line of a submitted file: the file path, primary license, preparation date,
' licensee name, contact, phone number and a list of other licenses, each string trimmed of NULs
' and spaces on construction. Each validated property carries CustomValidator attributes that name
' the private handlers below, and each handler sets IsValid and, on failure, a line number and
' message in the CustomValidationEventArgs. Unlike the record checks, these results carry no PII
' or names. The preparation date is converted once, lazily, and shared by its three checks, and
' the other-license checks walk the list and report only the first failing entry with its computed
' position.
Imports System.Text.RegularExpressions
Imports REIRView.Data.Validation

Public Class Header
     Inherits DataRowBase

#Region "Fields"
    Private _filePath As String = String.Empty
    Private _primaryLicense As String = String.Empty
    Private _preparationDate As String = String.Empty
    Private _prepDateAsDate As Date
    Private _convertedPrepDate As Boolean = False
    Private _licenseeName As String = String.Empty
    Private _contact As String = String.Empty
    Private _phoneNumber As String = String.Empty
    Private _otherLicenses As List(Of String)
#End Region

#Region "Constructors"

    ''' <summary>
    ''' All string arguments and others must be non-Nothing, because each is trimmed or counted.
    ''' </summary>
    Friend Sub New(filepath As String, isRevision3 As Boolean?, primaryLicense As String, prepDate As String, licenseeName As String, _
                 contact As String, phoneNumber As String, others As IEnumerable(Of String))

        MyBase.New(1, isRevision3)
        _filePath = filepath
        _primaryLicense = primaryLicense.Trim(Chr(0)).Trim
        _preparationDate = prepDate.Trim(Chr(0)).Trim
        _licenseeName = licenseeName.Trim(Chr(0)).Trim
        _contact = contact.Trim(Chr(0)).Trim
        _phoneNumber = phoneNumber.Trim(Chr(0)).Trim

        ' The list is always created, so OtherLicenses is empty, never Nothing, when others has no
        ' items.
        _otherLicenses = New List(Of String)
        If others.Count > 0 Then
            For i = 0 To others.Count - 1
                ' Items are trimmed and kept in input order, so the position of an entry in
                ' OtherLicenses matches its position in others.
                _otherLicenses.Add(others(i).Trim(Chr(0)).Trim)
            Next
        End If
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property FilePath() As String
        Get
            Return _filePath
        End Get
    End Property

    <Validation.CustomValidator("ValidatePrimaryLicense", ErrorLevel.IsWarning, 1, 1),
     Validation.CustomValidator("ValidatePrimaryLicense_Length", ErrorLevel.IsWarning, 1, 1)>
    Public ReadOnly Property PrimaryLicense() As String
        Get
            Return _primaryLicense
        End Get
    End Property
    Private Sub ValidatePrimaryLicense(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Same letters, digits and hyphen rule as the record primary license.
        If Not Regex.IsMatch(PrimaryLicense, "^[A-Za-z0-9-]+$") Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_LICENSE
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePrimaryLicense_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Between 3 and FIELD_LEN_LICENSE_NOS characters; "AB" fails.
        If PrimaryLicense.Length < 3 Or PrimaryLicense.Length > FIELD_LEN_LICENSE_NOS Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_LICENSE_LENGTH
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidatePreparationDate", ErrorLevel.IsWarning, 2, 15),
     Validation.CustomValidator("ValidatePreparationDate_1900", ErrorLevel.IsWarning, 2, 15),
     Validation.CustomValidator("ValidatePreparationDate_Today", ErrorLevel.IsError, 2, 15)>
    Public ReadOnly Property PreparationDate() As String
        Get
            Return _preparationDate
        End Get
    End Property
    Private ReadOnly Property PrepDateAsDate() As Date
        Get
            ' Converts on first read only; the flag stops a failed conversion from being retried
            ' by the other two date checks.
            If Not _convertedPrepDate AndAlso _prepDateAsDate = Nothing Then
                Utility.ConvertsToDate(PreparationDate, _prepDateAsDate)
                _convertedPrepDate = True
            End If
            Return _prepDateAsDate
        End Get
    End Property
    Private Sub ValidatePreparationDate(sender As Object, e As Validation.CustomValidationEventArgs)
        ' An unconverted date, still at Utility.DTM_MIN_VALUE, is reported as unreadable.
        If PrepDateAsDate = Utility.DTM_MIN_VALUE Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_PREP_DATE
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePreparationDate_1900(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Skips unreadable dates, then flags years before 1900: 1899 fails and 1900 passes.
        If PrepDateAsDate > Utility.DTM_MIN_VALUE AndAlso PrepDateAsDate.Year < 1900 Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_DATE_1900
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePreparationDate_Today(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Skips unreadable dates, then flags any date later than Today.
        If PrepDateAsDate > Utility.DTM_MIN_VALUE AndAlso PrepDateAsDate > Today Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_PREP_DATE_TODAY
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidateLicenseeName", ErrorLevel.IsWarning, 3, 24),
     Validation.CustomValidator("ValidateLicenseeName_Length", ErrorLevel.IsWarning, 3, 24)>
    Public ReadOnly Property LicenseeName() As String
        Get
            Return _licenseeName
        End Get
    End Property
    Private Sub ValidateLicenseeName(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Every character must have a code no higher than 255; a name containing a character such
        ' as a curly quote (U+2019) fails, while an empty name passes here and is caught by the
        ' length check.
        If Not LicenseeName.All(Function(c As Char) c <= ChrW(255)) Then
            e.IsValid = False
            e.LineNumber = Me.LineNumber
            e.ErrorMessage = ERR_MSG_LICENSEE
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateLicenseeName_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Between 3 and FIELD_LEN_LICENSEE characters.
        If LicenseeName.Length < 3 Or LicenseeName.Length > FIELD_LEN_LICENSEE Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_LICENSEE_LENGTH
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidateContact", ErrorLevel.IsWarning, 4, 97),
     Validation.CustomValidator("ValidateContact_Length", ErrorLevel.IsWarning, 4, 97)>
    Public ReadOnly Property Contact() As String
        Get
            Return _contact
        End Get
    End Property
    Private Sub ValidateContact(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Same code-255 character rule as the licensee name.
        If Not Contact.All(Function(c As Char) c <= ChrW(255)) Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_CONTACT
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateContact_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Between 3 and FIELD_LEN_CONTACT characters.
        If Contact.Length < 3 Or Contact.Length > FIELD_LEN_CONTACT Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_CONTACT_LENGTH
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidatePhoneNumber", ErrorLevel.IsWarning, 5, 170),
     Validation.CustomValidator("ValidatePhoneNumber_Length", ErrorLevel.IsWarning, 5, 170)>
    Public ReadOnly Property PhoneNumber() As String
        Get
            Return _phoneNumber
        End Get
    End Property
    Private Sub ValidatePhoneNumber(sender As Object, e As Validation.CustomValidationEventArgs)
        ' Only digits, parentheses, slash and hyphen: "(555)123-4567" passes, while "555 123 4567"
        ' and "555.123.4567" fail.
        If Not Regex.IsMatch(PhoneNumber, "^[0-9()/-]+$") Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_PHONE
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidatePhoneNumber_Length(sender As Object, e As Validation.CustomValidationEventArgs)
        ' At least 10 characters, so ten bare digits is the shortest value that passes.
        If PhoneNumber.Length < 10 Or PhoneNumber.Length > FIELD_LEN_PHONE Then
            e.IsValid = False
            e.LineNumber = 1
            e.ErrorMessage = ERR_MSG_PHONE_LENGTH
        Else
            e.IsValid = True
        End If
    End Sub

    <Validation.CustomValidator("ValidateOtherLicenses_Item", ErrorLevel.IsWarning, 6, 185),
     Validation.CustomValidator("ValidateOtherLicenses_ItemLength", ErrorLevel.IsWarning, 6, 185)>
    Public ReadOnly Property OtherLicenses() As IList(Of String)
        Get
            Return _otherLicenses
        End Get
    End Property
    Private Sub ValidateOtherLicenses_Item(sender As Object, e As Validation.CustomValidationEventArgs)
        If OtherLicenses.Count > 0 Then
            ' Like the date checks, reads the position from sender through late binding, then
            ' advances it per license.
            Dim charNum As Integer = sender.CharNumber
            Dim columnNum As Integer = sender.ColumnNumber

            For Each license As String In OtherLicenses
                ' The first license that fails the pattern ends the loop, so later bad entries in
                ' the same header are not reported.
                If Not Regex.IsMatch(license, "^[A-Za-z0-9-]+$") Then
                    e.IsValid = False
                    e.LineNumber = 1
                    e.CharNumber = charNum
                    e.ColumnNumber = columnNum
                    e.ErrorMessage = ERR_MSG_LICENSE
                    Return
                End If
                ' Each license is placed 14 characters and one column after the previous one;
                ' starting at charNum c and column k, a failing third license is reported at c +
                ' 28 and column k + 2.
                charNum += 14
                columnNum += 1
            Next
        End If

        ' Reached when the list is empty or every entry matched.
        e.IsValid = True
    End Sub
    Private Sub ValidateOtherLicenses_ItemLength(sender As Object, e As Validation.CustomValidationEventArgs)
        If OtherLicenses.Count > 0 Then
            Dim charNum As Integer = sender.CharNumber
            Dim columnNum As Integer = sender.ColumnNumber

            For Each license As String In OtherLicenses
                ' Between 3 and FIELD_LEN_LICENSE_NOS characters per entry; only the first entry
                ' that fails is reported.
                If license.Length < 3 Or license.Length > FIELD_LEN_LICENSE_NOS Then
                    e.IsValid = False
                    e.LineNumber = 1
                    e.CharNumber = charNum
                    e.ColumnNumber = columnNum
                    e.ErrorMessage = ERR_MSG_LICENSE_LENGTH
                    Return
                End If
                ' Same 14-character and one-column step as the pattern check, so both report the
                ' same position for the same entry.
                charNum += 14
                columnNum += 1
            Next
        End If

        ' An empty list passes, since no other licenses is accepted.
        e.IsValid = True
    End Sub

#End Region

End Class
