' Declares a validation rule on a record property: the attribute names a handler method on the
' record, an error level and a default column and character position. Before evaluation the owning
' code sets PropertyToValidate, whose Target is the record instance the handler is bound to by
' name. Evaluation resets the position to its defaults, invokes the handler with this attribute as
' sender, and copies the message, line, position and identifier details from the event args into
' the attribute. The first read of IsValid runs the handler and caches the result.
Namespace Validation
<AttributeUsage(AttributeTargets.Property, AllowMultiple:=True), Diagnostics.CodeAnalysis.ExcludeFromCodeCoverage()> _
Public NotInheritable Class CustomValidatorAttribute
    Inherits Attribute

    ''' <summary>
    ''' Kept private so every instance is created with a handler name, level and position.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal validationMethod As String, ByVal level As ErrorLevel, ByVal colNum As Integer, ByVal charNum As Integer)
        _methodToRun = validationMethod
        _errorLevel = level
        _columnNumber = colNum
        _columnNumberDefault = colNum
        _charNumber = charNum
        _charNumberDefault = charNum
    End Sub

    Private _methodToRun As String = String.Empty
    Public ReadOnly Property ValidationMethod() As String
        Get
            Return _methodToRun
        End Get
    End Property

    ''' <summary>
    ''' The handler name doubles as the key for grouping repeated failures of one rule in reports.
    ''' </summary>
    Public ReadOnly Property UniqueKey() As String
        Get
            Return _methodToRun
        End Get
    End Property

    Private _isValid As Boolean? = Nothing
    Public ReadOnly Property IsValid() As Boolean?
        Get
            ' Evaluated at most once through this property; later reads return the cached result.
            If IsNothing(_isValid) Then
                _isValid = EvaluateIsValid()
            End If
            Return _isValid
        End Get
    End Property

    Protected _errorLevel As ErrorLevel = ErrorLevel.None
    Public ReadOnly Property ErrorLevel() As ErrorLevel
        Get
            Return _errorLevel
        End Get
    End Property

    Public ReadOnly Property ErrorLevelDesc() As String
        Get
            Return GetDescription(_errorLevel)
        End Get
    End Property

    Private _errorMessage As String
    Public Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
        Protected Set(ByVal value As String)
            _errorMessage = value
        End Set
    End Property

    Private _lineNumber As Integer
    Public Property LineNumber() As Integer
        Get
            Return _lineNumber
        End Get
        Protected Set(ByVal value As Integer)
            _lineNumber = value
        End Set
    End Property

    Protected _columnNumber As Integer
    Public Property ColumnNumber() As Integer
        Get
            Return _columnNumber
        End Get
        Protected Set(ByVal value As Integer)
            _columnNumber = value
        End Set
    End Property

    Private _columnNumberDefault As Integer
    Public ReadOnly Property ColumnNumberDefault() As Integer
        Get
            Return _columnNumberDefault
        End Get
    End Property

    Private _charNumber As Integer
    Public Property CharNumber() As Integer
        Get
            Return _charNumber
        End Get
        Protected Set(ByVal value As Integer)
            _charNumber = value
        End Set
    End Property

    Private _charNumberDefault As Integer
    Public ReadOnly Property CharNumberDefault() As Integer
        Get
            Return _charNumberDefault
        End Get
    End Property

    Private _propertyToValidate As PropertyInfoExtended
    Public Property PropertyToValidate() As PropertyInfoExtended
        Get
            Return _propertyToValidate
        End Get
        Friend Set(ByVal value As PropertyInfoExtended)
            _propertyToValidate = value
        End Set
    End Property

    Public ReadOnly Property PropertyName() As String
        Get
            Return _propertyToValidate.Name
        End Get
    End Property

    Private _pii As String
    Public Property PII() As String
        Get
            Return _pii
        End Get
        Protected Set(ByVal value As String)
            _pii = value
        End Set
    End Property

    Private _piiType As String
    Public Property PII_Type() As String
        Get
            Return _piiType
        End Get
        Protected Set(ByVal value As String)
            _piiType = value
        End Set
    End Property

    Private _firstName As String
    Public Property FirstName() As String
        Get
            Return _firstName
        End Get
        Protected Set(ByVal value As String)
            _firstName = value
        End Set
    End Property

    Private _lastName As String
    Public Property LastName() As String
        Get
            Return _lastName
        End Get
        Protected Set(ByVal value As String)
            _lastName = value
        End Set
    End Property

    Public Sub Validate()
        ' Runs the handler only while no result is cached, filling the message, line and position
        ' fields.
        If IsNothing(_isValid) Then
            EvaluateIsValid()
        End If
    End Sub

    Private Function EvaluateIsValid() As Boolean
        ' Get appropriate method instance based on class type & method name
        Dim MethodToRun As EventHandler(Of CustomValidationEventArgs) = TryCast([Delegate].CreateDelegate(GetType(EventHandler(Of CustomValidationEventArgs)), PropertyToValidate.Target, ValidationMethod), EventHandler(Of CustomValidationEventArgs))

        ' reset the char number to the default char number value
        CharNumber = CharNumberDefault
        ' reset the column number to the default column number value
        ColumnNumber = ColumnNumberDefault

        Dim args As New CustomValidationEventArgs()
        ' Passing Me lets a handler read the reset defaults, for example CharNumber 43, and offset
        ' from them.
        MethodToRun.Invoke(Me, args)
        ' set error message to whatever event args message is
        ' the instance of this attribute is passed to the event handler
        ErrorMessage = args.ErrorMessage
        ' Copied unconditionally, so a passing handler that sets no line leaves LineNumber at 0.
        LineNumber = args.LineNumber
        ' Zero means the handler left the position unset, so the default is kept; a handler that
        ' sets 48 overrides 43.
        If args.CharNumber <> 0 Then
            CharNumber = args.CharNumber
        End If
        If args.ColumnNumber <> 0 Then
            ColumnNumber = args.ColumnNumber
        End If
        ' The identifier and names travel with the result so reports can tie a failure to the
        ' person on the row.
        PII = args.PII
        PII_Type = args.PII_Type
        FirstName = args.FirstName
        LastName = args.LastName
        Return args.IsValid
    End Function

End Class
End Namespace
