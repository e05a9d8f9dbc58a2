Imports Xunit

Public Class ReportTests

    <Fact>
    Public Sub DistributionSummaryBandsTotalsAndCounts()
        ' One person's two doses are summed into one band. The short licensee name is a warning
        ' and the unlisted license an error.
        Dim dst As String = Reports(False, Header(licensee:="AB"),
                                    Dose("111111111", finish:="20250630"), Dose("111111111", start:="20250801"),
                                    Dose("222222222", cede:="0.100", tede:="0.350"), Intake("222222222"),
                                    Dose("333333333", license:="LIC-999"))(0)

        Assert.Contains("0.250 - 0.500                            2                   0.600", dst)
        Assert.Contains("0.500 - 0.750                            1                   0.500", dst)
        Assert.Contains("Total Monitored:                         3", dst)
        Assert.Contains("Total Collective TEDE (rem):                                 1.100", dst)
        Assert.Contains("Total CEDE:                                                  0.100", dst)
        Assert.Contains("Number of Intake Records:                1", dst)
        Assert.Contains("Errors:                                  1", dst)
        Assert.Contains("Warnings:                                1", dst)
        Assert.Contains("Licensee name must be between 3 and 72 characters long: (1)", dst)
        Assert.Contains("Record primary license does not match any license number in file header: (1)", dst)
    End Sub

    <Fact>
    Public Sub ErrorReportSortsByLineAndRedactsId()
        ' Line 3's license error is a file-level check, listed before line 2's record check.
        Dim lines = {Header(), Dose("123456789", cede:="0.100", tede:="0.350"), Dose("987654321", license:="LIC-999")}
        Dim redacted As String = Reports(False, lines)(1)
        Dim full As String = Reports(True, lines)(1)

        Assert.True(redacted.IndexOf("WARNING: Line=2 Col=0 Char=0 ID=6789 ID_TYPE=SSN FName=John LName=Public: If a dose record has CEDE value > 0") <
                    redacted.IndexOf("ERROR: Line=3 Col=3 Char=18 ID=4321 ID_TYPE=SSN"))
        Assert.Contains("ID=123456789 ", full)
        Assert.Contains("ID=987654321 ", full)
        Assert.DoesNotContain("No validation errors", full)
        Assert.Contains("No validation errors or warnings were found in the submitted file.", Reports(False, Header(), Dose("123456789"))(1))
    End Sub

    <Fact>
    Public Sub HeaderCheckIsReportedAtLineOne()
        Dim err As String = Reports(False, Header(prepDate:="18991231"), Dose("123456789"))(1)

        Assert.Contains("WARNING: Line=1 Col=2 Char=15 ID= ID_TYPE= FName= LName=: Dates before 1900 are likely not accurate", err)
    End Sub

    <Fact>
    Public Sub UnreadableLinesAreCounted()
        Dim reported = Reports(False, Header(), Dose("123456789"), Record("X", "223456789", License), Dose("1234567890123"))

        Assert.Contains("Errors:                                  2", reported(0))
        Assert.Contains("REIRView was unable to read 2 lines because of improper formatting.", reported(1))
    End Sub

    <Fact>
    Public Sub HeaderBrokenAfterItsDateStillGivesBothReports()
        Dim reported = Reports(False, Header(licensee:=New String("A"c, 80)), Dose("123456789"))

        Assert.Contains("Total Monitored:                         1", reported(0))
        Assert.Contains("Errors:                                  1", reported(0))
        Assert.Contains("REIRView was unable to read 1 lines because of improper formatting.", reported(1))
    End Sub
End Class
