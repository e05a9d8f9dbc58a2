' Pairs a property's reflection info with the object that owns it, so validators can read the live
' value and bind their handlers to that object through Target. Value reads the property afresh on
' every access.
Imports System.Reflection
Imports System.Diagnostics.CodeAnalysis

Namespace Validation
<ExcludeFromCodeCoverage()>
Public Class PropertyInfoExtended

    Public Sub New(propertyInfo As PropertyInfo, targetInstance As Object)
        _propInfo = propertyInfo
        _target = targetInstance
    End Sub

    Private _propInfo As PropertyInfo
    Public ReadOnly Property Name As String
        Get
            Return _propInfo.Name
        End Get
    End Property

    Public ReadOnly Property Value As Object
        Get
            Return _propInfo.GetValue(_target, Nothing)
        End Get
    End Property

    Public ReadOnly Property Type As Type
        Get
            Return _propInfo.PropertyType
        End Get
    End Property

    Private _target As Object
    Public ReadOnly Property Target() As Object
        Get
            Return _target
        End Get
    End Property
End Class
End Namespace
