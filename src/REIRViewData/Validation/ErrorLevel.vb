Imports System.ComponentModel

Namespace Validation
''' <summary>
''' None = 0 is the value of an unassigned ErrorLevel. The Description attributes give each level
''' its display text.
''' </summary>
Public Enum ErrorLevel
    ''' <summary>
    ''' Enumeration 1
    ''' </summary>
    <Description("Not initialized")> None = 0
    ''' <summary>
    ''' Enumeration 2
    ''' </summary>
    <Description("Error")> IsError = 1
    ''' <summary>
    ''' Enumeration 3
    ''' </summary>
    <Description("Warning")> IsWarning = 2
End Enum
End Namespace
