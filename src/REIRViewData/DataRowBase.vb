Imports REIRView.Data.Validation
''' <summary>
''' DataRowBase is the base class for all Form5 DataRows and Header
''' </summary>
Public MustInherit Class DataRowBase
    Inherits EntityBase

    ''' <summary>
    ''' Line of this row in the input file. Validators copy it into the error they report.
    ''' </summary>
    Private _lineNumber As Integer
    Private _isRevision3 As Nullable(Of Boolean) 'To be populated when validating record

    Protected Sub New(ByVal lineNum As Integer)
        _lineNumber = lineNum
    End Sub

    ''' <summary>
    ''' isRev3 may be Nothing while the revision is not yet known.
    ''' </summary>
    Protected Sub New(ByVal lineNum As Integer, ByVal isRev3 As Nullable(Of Boolean))
        _lineNumber = lineNum
        _isRevision3 = isRev3
    End Sub

    Public ReadOnly Property LineNumber() As Integer
        Get
            Return _lineNumber
        End Get
    End Property

    Public ReadOnly Property IsRevision3() As Nullable(Of Boolean)
        Get
            Return _isRevision3
        End Get
    End Property
End Class
