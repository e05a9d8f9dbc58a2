Imports REIRView.Data
Imports REIRView.Data.FileIO
Imports Xunit

Public Class ReadFileTests

    <Fact>
    Public Sub ReadsRevision3File()
        Dim file As SubmittedFile = Read(Header() & "AB1", Dose("123456789"), Intake("223456789"), Comment("123456789", "Left in June"))

        Assert.True(file.Header.IsRevision3)
        Assert.Equal("LIC-001", file.Header.PrimaryLicense)
        Assert.Equal("20260110", file.Header.PreparationDate)
        Assert.Equal("Acme Radiography Inc", file.Header.LicenseeName)
        Assert.Equal("(555)123-4567", file.Header.PhoneNumber)
        Assert.Equal({"LIC-002", "AB1"}, file.Header.OtherLicenses)
        Assert.Equal({"D", "I", "C"}, file.Form5Records.Select(Function(r) r.RecordType))
        Dim doseRecord = DirectCast(file.Form5Records(0), Form5Record_Dose)
        Assert.Equal({"Public", "20250101", "20251231", "0.250", "0.200", "0.300", "0.400", "0.250"}, {doseRecord.LastName, doseRecord.MonitoringStart, doseRecord.MonitoringEnd, doseRecord.EDEX, doseRecord.DDE, doseRecord.LDE, doseRecord.SDE_WB, doseRecord.TEDE})
        Assert.True(doseRecord.IsEDEX_Record)
        Dim intakeRecord = DirectCast(file.Form5Records(1), Form5Record_Intake)
        Assert.Equal({"223456789", "H-3", "D", "H", "1.5"}, {intakeRecord.EmployeeID, intakeRecord.Nuclide, intakeRecord.LungClearanceClass, intakeRecord.Mode, intakeRecord.Intake})
        Assert.Equal("Left in June", DirectCast(file.Form5Records(2), Form5Record_Comment).Comment)
        Assert.Empty(file.MalformedRows)
    End Sub

    <Fact>
    Public Sub ReadsRevision2FileWithoutEdexColumn()
        Dim file As SubmittedFile = Read(Header(rev3:=False), Dose("123456789", rev3:=False))

        Assert.False(file.Header.IsRevision3)
        Assert.Equal("20260110", file.Header.PreparationDate)
        Dim doseRecord = DirectCast(file.Form5Records.Single(), Form5Record_Dose)
        Assert.False(doseRecord.IsEDEX_Record)
        Assert.Equal({"0.200", "0.300", "0.400", "ND", "ND", "0.200", "0.200"}, {doseRecord.DDE, doseRecord.LDE, doseRecord.SDE_WB, doseRecord.CEDE, doseRecord.CDE, doseRecord.TEDE, doseRecord.TODE})
        Assert.Empty(file.ErrorsForEntity)
        Assert.Empty(doseRecord.ErrorsForEntity)
    End Sub

    <Fact>
    Public Sub UnreadableHeaderOrEmptyFileRaisesHeaderFormattingException()
        Assert.Throws(Of HeaderFormattingException)(Function() Read(Header(rev3:=False, prepDate:="2026AB10"), Dose("123456789", rev3:=False)))
        Assert.Throws(Of HeaderFormattingException)(Function() FileReader.ReadFile(Write()))
    End Sub
End Class
