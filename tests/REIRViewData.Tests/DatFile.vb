Imports System.IO
Imports REIRView.Data
Imports REIRView.Data.FileIO

''' <summary>
''' Builds the fixed-width lines of a Form 5 .dat file, and reads and reports them as
''' MainWindowVM.OnValidate does.
''' </summary>
Friend Module DatFile
    Public Const License As String = "LIC-001"

    ''' <summary>
    ''' Pads a value to its field width and adds the space that ends the field.
    ''' </summary>
    Public Function Pad(value As String, width As Integer) As String
        Return value.PadRight(width) & " "
    End Function

    Public Function Header(Optional rev3 As Boolean = True, Optional prepDate As String = "20260110", Optional licensee As String = "Acme Radiography Inc") As String
        Return Pad(License, 13) & If(rev3, "RG8.7REV03 ", "") & Pad(prepDate, 8) & Pad(licensee, 72) & Pad("Jane Roe", 72) & Pad("(555)123-4567", 14) & Pad("LIC-002", 13)
    End Function

    Public Function Record(kind As String, id As String, license As String) As String
        Return Pad(id, 12) & Pad("SSN", 3) & Pad(license, 13) & Pad("20260110", 8) & Pad(kind, 1)
    End Function

    ''' <summary>
    ''' A dose line whose doses agree: TEDE is EDEX (0.250) + CEDE in revision 3 and DDE (0.200) +
    ''' CEDE in revision 2, and TODE is DDE + CDE.
    ''' </summary>
    Public Function Dose(id As String, Optional start As String = "20250101", Optional finish As String = "20251231", Optional cede As String = "ND", Optional tede As String = Nothing, Optional rev3 As Boolean = True, Optional license As String = DatFile.License) As String
        Dim line As String = Record("D", id, license) & Pad("John", 25) & Pad("Q", 1) & Pad("Public", 25) & Pad("M", 1) & Pad("19800115", 8) & Pad(start, 8) & Pad(finish, 8) & Pad("R", 1) & Pad("R", 1)
        If rev3 Then line &= Pad("0.250", 8)
        For Each value In {"0.200", "0.300", "0.400", "ND", cede, "ND", If(tede, If(rev3, "0.250", "0.200")), "0.200"}
            line &= Pad(value, 8)
        Next
        Return line
    End Function

    Public Function Intake(id As String, Optional amount As String = "1.5") As String
        Return Record("I", id, License) & Pad("H-3", 9) & Pad("D", 1) & Pad("H", 1) & Pad(amount, 10)
    End Function

    Public Function Comment(id As String, text As String) As String
        Return Record("C", id, License) & text
    End Function

    Public Function Write(ParamArray lines() As String) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".dat")
        File.WriteAllLines(path, lines)
        Return path
    End Function

    Public Function Read(ParamArray lines() As String) As SubmittedFile
        Return FileReader.ReadFile(Write(lines))
    End Function

    ''' <summary>
    ''' Reads the file and writes both reports beside it; returns the .dst and .err texts.
    ''' </summary>
    Public Function Reports(showRedactedPII As Boolean, ParamArray lines() As String) As String()
        Dim path As String = Write(lines)
        Dim dstPath As String = IO.Path.ChangeExtension(path, ".dst")
        Dim errPath As String = IO.Path.ChangeExtension(path, ".err")
        Dim submitted As SubmittedFile = FileReader.ReadFile(path)
        DistributionFileWriter.WriteDistributionFile(submitted, dstPath)
        ErrorFileWriter.WriteErrorFile(submitted, errPath, showRedactedPII)
        Return {File.ReadAllText(dstPath), File.ReadAllText(errPath)}
    End Function
End Module
