Namespace Validation
''' <summary>
''' Base of every validated entity. Validator runs the CustomValidator attributes on the entity's
''' public properties, and ErrorsForEntity keeps the ones that failed.
''' </summary>
Public MustInherit Class EntityBase

    Private _errorsForEntity As New List(Of CustomValidatorAttribute)

    Public ReadOnly Property Validator() As EntityValidator
        Get
            Return New EntityValidator(Me)
        End Get
    End Property

    ''' <summary>
    ''' The validators that failed on the last Validate. Empty until then.
    ''' </summary>
    Public ReadOnly Property ErrorsForEntity() As IList(Of CustomValidatorAttribute)
        Get
            Return _errorsForEntity
        End Get
    End Property

    ''' <summary>
    ''' Reads the result of the last Validate and runs no validator itself, since a validator
    ''' caches its first answer and cross-record checks need the whole file.
    ''' </summary>
    Public Overridable ReadOnly Property IsValid() As Boolean
        Get
            Return _errorsForEntity.Count = 0
        End Get
    End Property
End Class

''' <summary>
''' Runs the validators of one entity. For a SubmittedFile it also runs those of its Header, which
''' are listed with the file's own, and those of every record, which each record keeps.
''' </summary>
Public Class EntityValidator

    Private _entity As EntityBase

    Friend Sub New(ByVal entity As EntityBase)
        _entity = entity
    End Sub

    Public Sub Validate()
        _entity.ErrorsForEntity.Clear()
        AddFailures(_entity, _entity.ErrorsForEntity)

        Dim file As SubmittedFile = TryCast(_entity, SubmittedFile)
        If file IsNot Nothing Then
            If file.Header IsNot Nothing Then AddFailures(file.Header, file.ErrorsForEntity)
            For Each record In file.Form5Records
                record.Validator.Validate()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each attribute instance is new, so its cached result starts empty. Binding it to the entity
    ''' lets EvaluateIsValid find the handler method on that entity.
    ''' </summary>
    Private Shared Sub AddFailures(ByVal entity As EntityBase, ByVal errors As IList(Of CustomValidatorAttribute))
        For Each prop In entity.GetType().GetProperties()
            For Each check As CustomValidatorAttribute In prop.GetCustomAttributes(GetType(CustomValidatorAttribute), True)
                check.PropertyToValidate = New PropertyInfoExtended(prop, entity)
                If Not check.IsValid Then errors.Add(check)
            Next
        Next
    End Sub
End Class
End Namespace
