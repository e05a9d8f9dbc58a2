' Models an intake row ("I" record type) of a submitted file: nuclide, lung clearance class,
' intake mode and intake amount, each trimmed of null padding and whitespace when constructed.
' Validator attributes on each property name private handlers in this class, which the validation
' attribute binds to this instance and invokes. Each handler sets IsValid and, on failure, the
' message, line number and employee identifier. The class checks depend on Mode, so several class
' results can arise from one row. Only an unknown mode or class value is an error; the other
' checks are warnings.
Imports System.Globalization

''' <summary>
''' Instances are built only inside this assembly (the constructor is Friend) from fields already
''' cut from one row; the parent file and line number go to the base record.
''' </summary>
Public Class Form5Record_Intake
    Inherits Form5RecordBase

    Friend Sub New(ByVal parent As SubmittedFile, ByVal lineNumber As Integer, ByVal employeeID As String, ByVal idType As String, ByVal primaryLicense As String, prepDate As String, ByVal nuclide As String, ByVal cclass As String, ByVal mode As String, ByVal intake As String)
        MyBase.New(parent, lineNumber, employeeID, idType, primaryLicense, prepDate)
        _nuclide = nuclide.Trim(vbNullChar).Trim()
        _lungClearanceClass = cclass.Trim(vbNullChar).Trim()
        _mode = mode.Trim(vbNullChar).Trim()
        _intake = intake.Trim(vbNullChar).Trim()
    End Sub

    Public Overrides ReadOnly Property RecordType() As String
        Get
            Return "I"
        End Get
    End Property

    Private _nuclide As String = String.Empty
    <Validation.CustomValidator("ValidateNuclide", Validation.ErrorLevel.IsWarning, 6, 43)>
    Public ReadOnly Property Nuclide() As String
        Get
            Return _nuclide
        End Get
    End Property
    Private Sub ValidateNuclide(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' The nuclide is upper-cased before the lookup, so the row's letter case does not affect
        ' the match against the list's entries.
        If Not Nuclides.NuclidesList.Contains(Nuclide.ToUpper()) Then
            e.LineNumber = LineNumber
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_NUCLIDE
            e.PII = EmployeeID
            e.PII_Type = ID_Type
        Else
            e.IsValid = True
        End If
    End Sub

    Private _lungClearanceClass As String = String.Empty
    ''' <summary>
    ''' Five checks share column 7 and start position 53: four warnings tie the class to its mode
    ''' and one error rejects a letter outside the ten known classes. For mode "B" with class "D",
    ''' only the B warning fails, since D is a known class.
    ''' </summary>
    <Validation.CustomValidator("ValidateClass_H", Validation.ErrorLevel.IsWarning, 7, 53),
    Validation.CustomValidator("ValidateClass_O", Validation.ErrorLevel.IsWarning, 7, 53),
    Validation.CustomValidator("ValidateClass_J", Validation.ErrorLevel.IsWarning, 7, 53),
    Validation.CustomValidator("ValidateClass_G", Validation.ErrorLevel.IsWarning, 7, 53),
    Validation.CustomValidator("ValidateClass_Value", Validation.ErrorLevel.IsError, 7, 53)>
    Public ReadOnly Property LungClearanceClass() As String
        Get
            Return _lungClearanceClass
        End Get
    End Property
    Private Sub ValidateClass_H(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' Rows in any other mode pass this check; their classes are tested by the mode-specific
        ' checks and by ValidateClass_Value.
        If Me.Mode = "H" Then
            If LungClearanceClass <> "D" And
                LungClearanceClass <> "Y" And
                LungClearanceClass <> "W" And
                LungClearanceClass <> "F" And
                LungClearanceClass <> "M" And
                LungClearanceClass <> "S" And
                LungClearanceClass <> "V" Then
                e.IsValid = False
                e.ErrorMessage = ERR_MSG_CLASS_MODE_H
                e.LineNumber = LineNumber
                e.PII = EmployeeID
                e.PII_Type = ID_Type
                Exit Sub
            End If
        End If
        e.IsValid = True
    End Sub
    Private Sub ValidateClass_O(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' Example: mode "B" requires class "O"; mode "H" with class "O" passes here but fails
        ' ValidateClass_H.
        If Me.Mode = "B" And LungClearanceClass <> "O" Then
            e.LineNumber = LineNumber
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_CLASS_MODE_B
            e.PII = EmployeeID
            e.PII_Type = ID_Type
            Exit Sub
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateClass_J(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        If Me.Mode = "J" And LungClearanceClass <> "J" Then
            e.LineNumber = LineNumber
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_CLASS_MODE_J
            e.PII = EmployeeID
            e.PII_Type = ID_Type
            Exit Sub
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateClass_G(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        If Me.Mode = "G" And LungClearanceClass <> "G" Then
            e.LineNumber = LineNumber
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_CLASS_MODE_G
            e.PII = EmployeeID
            e.PII_Type = ID_Type
            Exit Sub
        Else
            e.IsValid = True
        End If
    End Sub
    Private Sub ValidateClass_Value(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' Accepts the union of the classes allowed by every mode: the seven inhalation letters
        ' plus J, G and O. An empty class, left when the field was blank or all null characters,
        ' fails as an error.
        If LungClearanceClass <> "D" And
            LungClearanceClass <> "Y" And
            LungClearanceClass <> "W" And
            LungClearanceClass <> "F" And
            LungClearanceClass <> "M" And
            LungClearanceClass <> "S" And
            LungClearanceClass <> "V" And
            LungClearanceClass <> "J" And
            LungClearanceClass <> "G" And
            LungClearanceClass <> "O" Then
            e.LineNumber = LineNumber
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_CLASS_VALUE
            e.PII = EmployeeID
            e.PII_Type = ID_Type
        Else
            e.IsValid = True
        End If
    End Sub

    Private _mode As String = String.Empty
    <Validation.CustomValidator("ValidateMode", Validation.ErrorLevel.IsError, 8, 55)>
    Public ReadOnly Property Mode As String
        Get
            Return _mode
        End Get
    End Property
    Private Sub ValidateMode(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        ' Only H, B, J and G are accepted; any other mode, including an empty one, leaves all four
        ' mode-specific class checks passing, so this error is the one reported for it.
        If Mode <> "H" And Mode <> "B" And Mode <> "J" And Mode <> "G" Then
            e.IsValid = False
            e.ErrorMessage = ERR_MSG_MODE_INVALID
            e.LineNumber = LineNumber
            e.PII = EmployeeID
            e.PII_Type = ID_Type
        Else
            e.IsValid = True
        End If
    End Sub

    Private _intake As String = String.Empty
    <Validation.CustomValidator("ValidateIntake_PositiveNumber", Validation.ErrorLevel.IsWarning, 9, 57)>
    Public ReadOnly Property Intake As String
        Get
            Return _intake
        End Get
    End Property
    Private Sub ValidateIntake_PositiveNumber(ByVal sender As Object, ByVal e As Validation.CustomValidationEventArgs)
        Dim dose As Decimal = 0D
        ' NumberStyles.Float with en-US accepts a sign, a decimal point, an exponent and
        ' surrounding whitespace, but no thousands separator. "1.5E-3" passes, "1,000" fails, and
        ' "0" or "-2" fail the positive check. Parsing straight to Decimal makes a value beyond its
        ' range, such as "1E30", fail too instead of overflowing.
        Dim result As Boolean = Decimal.TryParse(Intake, NumberStyles.Float, New CultureInfo("en-US"), dose) AndAlso dose > 0D
        If Not result Then
            e.LineNumber = LineNumber
            e.ErrorMessage = ERR_MSG_INTAKE_POSITIVE_NUM
            e.IsValid = False
            e.PII = EmployeeID
            e.PII_Type = ID_Type
        Else
            e.IsValid = True
        End If
    End Sub

End Class
