Imports REIRView.Data
Imports REIRView.Data.Validation
Imports Xunit

Public Class RuleTests

    Private Shared Function Failed(entity As EntityBase) As IEnumerable(Of String)
        Return entity.ErrorsForEntity.Select(Function(e) e.UniqueKey)
    End Function

    <Fact>
    Public Sub CedeNeedsAnIntakeAnywhereInTheFile()
        Dim withIntake As SubmittedFile = Read(Header(), Dose("123456789", cede:="0.100", tede:="0.350"), Intake("123456789"))
        Dim without As SubmittedFile = Read(Header(), Dose("123456789", cede:="0.100", tede:="0.350"), Intake("999999999"))

        Assert.DoesNotContain("ValidateCEDE_HasIntake", Failed(withIntake.Form5Records(0)))
        Assert.Contains("ValidateCEDE_HasIntake", Failed(without.Form5Records(0)))
    End Sub

    <Fact>
    Public Sub OutOfRangeIntakeAndNonAsciiCommentAreWarnings()
        Dim file As SubmittedFile = Read(Header(), Intake("123456789", "1E30"), Comment("123456789", "Left in αugust"))

        Assert.Equal({"ValidateIntake_PositiveNumber"}, Failed(file.Form5Records(0)))
        Assert.Equal({"ValidateComment_ASCII"}, Failed(file.Form5Records(1)))
    End Sub

    <Fact>
    Public Sub PeriodsOfOnePersonMayNotOverlapOrTouch()
        Dim overlapping As SubmittedFile = Read(Header(), Dose("123456789", finish:="20250731"), Dose("123456789", start:="20250601"))
        Dim sharingADay As SubmittedFile = Read(Header(), Dose("123456789", finish:="20250630"), Dose("123456789", start:="20250630"))
        Dim touching As SubmittedFile = Read(Header(), Dose("123456789", finish:="20250630"), Dose("123456789", start:="20250701"))
        Dim apart As SubmittedFile = Read(Header(), Dose("123456789", finish:="20250630"), Dose("223456789", start:="20250601"))

        Assert.Equal({"ValidateForm5Record_MultipleDosesOverlap"}, Failed(overlapping))
        Assert.Equal({"ValidateForm5Record_MultipleDosesOverlap"}, Failed(sharingADay))
        Assert.Equal({"ValidateForm5Record_MultipleDosesContiguous"}, Failed(touching))
        Assert.Empty(Failed(apart))
    End Sub

    <Fact>
    Public Sub RecordLicenseMustBeListedInHeader()
        Assert.Empty(Failed(Read(Header(), Dose("123456789", license:="LIC-002"))))
        Assert.Equal({"ValidateForm5Record_Licenses"}, Failed(Read(Header(), Dose("123456789", license:="LIC-999"))))
    End Sub

    <Fact>
    Public Sub DoseDatesMustFallInTheMonitoringYear()
        Assert.Empty(Failed(Read(Header(), Dose("123456789"), Dose("223456789", start:="20260101", finish:="20260131"))))
        Assert.Equal({"ValidateForm5Record_MonitoringYear"}, Failed(Read(Header(), Dose("123456789"), Dose("223456789", start:="20260101", finish:="20260201"))))
    End Sub
End Class
