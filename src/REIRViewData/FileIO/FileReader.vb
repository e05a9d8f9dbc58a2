' Parses a fixed-width text file into a SubmittedFile. ReadFile turns the first line into a header
' with GetHeader, then passes each later line to GetRecord and sorts each result into the file's
' malformed rows or its Form5 records before running the file's validator. Both parsers read
' fields in a fixed order from a StringReader into char arrays sized by FIELD_LEN constants,
' consuming a separator after each field with Utility.ReadSpaceBetweenFields. They track the field
' being read, so an ApplicationException mid-line becomes a MalformedRow naming that field. The
' header's revision flag decides whether dose records carry an EDEX field.
Namespace FileIO

    Public NotInheritable Class FileReader

        ''' <summary>
        ''' Private constructor keeps the class from being instantiated; ReadFile, GetHeader and
        ''' GetRecord are all Shared.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Returnes a SubmittedFile object from a specified path
        ''' </summary>
        ''' <param name="filePath">The absolute file path of the file to be read</param>
        ''' <returns>A new SubmittedFile object</returns>
        ''' <exception cref="Data.FileIO.HeaderFormattingException">Thrown when the header line of the file is malformed or missing</exception>
        ''' <exception cref="Data.FileIO.RowFormattingException">Thrown when there is a non-specific formatting problem with the file</exception>
        ''' <remarks>This class is specifically designed to parse form 5 files</remarks>
        Public Shared Function ReadFile(ByVal filePath As String) As SubmittedFile

            ' Create a file object
            Dim file As SubmittedFile = Nothing

            'Filestream, charbuffer, and stringholder declarations
            Using r As New IO.StreamReader(filePath, Text.Encoding.Default)

                ' ReadLine returns Nothing for an empty file. It is read as an empty header line,
                ' so an empty file surfaces as HeaderFormattingException like any unreadable header.
                Dim firstLine As String = If(r.ReadLine, String.Empty)
                ' Gives a Header, or a MalformedRow for row 1 when a field read fails. The header
                ' is parsed before the loop because its revision flag decides how every record
                ' line is read.
                Dim header As DataRowBase = GetHeader(firstLine, filePath)

                ' GetHeader passes its flag into the MalformedRow it builds on failure. It leaves
                ' the flag unset only when it fails before the revision or date field is settled,
                ' which includes a date that does not convert.
                If header.IsRevision3.HasValue Then
                    Dim lineNumber As Integer = 1
                    Dim form5RecordList As List(Of Form5RecordBase)
                    Dim malformedrows As List(Of MalformedRow)
                    form5RecordList = New List(Of Form5RecordBase)
                    malformedrows = New List(Of MalformedRow)

                    ' The file is built before any record is read because each record receives it
                    ' as its parent. Rows are then added through the file's MalformedRows and
                    ' Form5Records properties.
                    file = New SubmittedFile(header, form5RecordList, malformedrows)

                    'Declare variable to hold each record
                    Dim recordString As String = String.Empty

                    'Loop until file has been read to completion
                    Do Until r.Peek < 0
                        ' An empty line is not skipped. Every Read on it returns nothing, so the
                        ' record type is a NUL character and, unless a separator read throws
                        ' first, GetRecord returns a MalformedRow from its Case Else.
                        recordString = r.ReadLine 'Get the next record string from stream

                        'Get a new record
                        Dim record As DataRowBase = GetRecord(lineNumber, recordString, file, header.IsRevision3)

                        'Throw an exception if the record is null and cannot be processed.
                        If record Is Nothing Then Throw New RowFormattingException(String.Format(ERR_MSG_RECORD_FORMAT, lineNumber), lineNumber)

                        'Deal with the returned record
                        If record IsNot Nothing AndAlso Not record.IsValid AndAlso TypeOf record Is MalformedRow Then
                            ' Only a MalformedRow that reports itself invalid goes here; every
                            ' other row is cast to Form5RecordBase in the next branch.
                            file.MalformedRows.Add(CType(record, MalformedRow))
                        ElseIf record IsNot Nothing Then
                            file.Form5Records.Add(CType(record, Form5RecordBase))
                        End If
                    Loop

                    ' Runs once, after the loop has added every row, so validation happens only
                    ' after the whole file has been read.
                    file.Validator.Validate()
                Else
                    ' Turns a header with no revision flag into an exception, so the read stops
                    ' and no SubmittedFile is returned.
                    Throw New HeaderFormattingException(ERR_MSG_HEADER_FORMAT)
                End If

            End Using

            ' Reached only on the branch that built file, since the other branch throws.
            ' Exceptions not caught in GetRecord propagate out after the Using closes the stream.
            Return file

        End Function

        ''' <summary>
        ''' Parses the header line field by field and returns a Header, or a MalformedRow for row 1
        ''' if an ApplicationException is raised. filepath is only handed through to the Header.
        ''' </summary>
        Private Shared Function GetHeader(ByVal headerString As String, ByVal filepath As String) As DataRowBase

            'Create a file header and record number variable
            Dim header As DataRowBase = Nothing
            ' Stays Nothing until the revision/date field is decided; ReadFile relies on this to
            ' tell a header that failed early. It becomes True for a revision marker and False
            ' otherwise.
            Dim headerIsRevision3 As Boolean? = Nothing

            'Basic field accounting variables.
            Dim malformedfieldname As String = ""
            ' These values always describe the field currently being read, and they are what the
            ' Catch reports. The start index is a running total: in a revision header the date is
            ' reported at 14 + 11 + 9 = 34, in a plain one at 14 + 9 = 23.
            Dim malformedfieldnumber As Integer = 0
            Dim malformedfieldstartindex As Integer = 0
            Dim malformedfieldmessage As String = String.Empty

            'Read the header line of the file
            Using strReader As New IO.StringReader(headerString)
                Try
                    'Set up character arrays in accordance with fixed length format
                    Dim comp_lic_no As Char() = New Char(FIELD_LEN_LICENSE_NOS - 1) {}
                    Dim rel_date As Char() = New Char(FIELD_LEN_DATES - 1) {}
                    Dim licensee_name As Char() = New Char(FIELD_LEN_LICENSEE - 1) {}
                    Dim contact As Char() = New Char(FIELD_LEN_CONTACT - 1) {}
                    Dim phone_no As Char() = New Char(FIELD_LEN_PHONE - 1) {}


                    ' Tracking values are set before each Read, so a failure in that Read, or in
                    ' the separator read after it, is reported against this field.
                    malformedfieldname = "Primary license"
                    malformedfieldnumber += 1
                    malformedfieldstartindex = 14
                    malformedfieldmessage = ERR_MSG_LICENSE_LENGTH

                    ' The license width comes from FIELD_LEN_LICENSE_NOS, the same constant used
                    ' for the extra licenses at the end of the line.
                    strReader.Read(comp_lic_no, 0, FIELD_LEN_LICENSE_NOS)
                    Utility.ReadSpaceBetweenFields(strReader)

                    ' Eight characters are read before the layout is known. They are either the
                    ' start of a revision marker or the date itself.
                    Dim dateOrRevision As Char() = New Char(7) {}

                    strReader.Read(dateOrRevision, 0, 8)
                    ' Lowercased, so the marker matches in any letter case.
                    Select Case New String(dateOrRevision).ToLower
                        Case "rg8.7rev" 'This is a revision header. Read the rest of the revision field
                            ' Reads the two remaining revision characters into the same array.
                            ' They are not checked or kept, only consumed to reach the separator.
                            strReader.Read(dateOrRevision, 0, 2)

                            malformedfieldname = "Revision"
                            malformedfieldnumber += 1
                            ' The running index becomes 25 here, so every later header field is
                            ' reported 11 further along than in a plain header.
                            malformedfieldstartindex += 11
                            malformedfieldmessage = ERR_MSG_REVISION_LENGTH

                            ' Set before the date is read, so a failure from here on still passes
                            ' a True flag into the MalformedRow.
                            headerIsRevision3 = True

                            'Read another space (required after revision string field)
                            Utility.ReadSpaceBetweenFields(strReader)

                            ' In a revision header the date follows the marker and its separator.
                            strReader.Read(rel_date, 0, FIELD_LEN_DATES) 'Read the date field.
                        Case Else 'This is not a revision header. The dateOrRevision array should be the rel_date array
                            'Validate that the returned value is a valid date
                            Dim strResultDate As String = New String(dateOrRevision)
                            Dim testDate As DateTime = DateTime.MinValue
                            ' A failed conversion throws HeaderFormattingException, which derives
                            ' from ApplicationException and is caught below. The header therefore
                            ' comes back as a MalformedRow with no revision flag, and ReadFile
                            ' throws its own header error instead of this message.
                            If Utility.ConvertsToDate(strResultDate, testDate) Then
                                ' The array itself becomes the date buffer; no characters are
                                ' copied.
                                rel_date = dateOrRevision
                            Else
                                Throw New HeaderFormattingException("REIRView is unable to read your file. Please check the formatting of the header record and try again.")
                            End If
                    End Select

                    'Set headerisrevision3 to false if it hasn't already been set.
                    If Not headerIsRevision3.HasValue Then headerIsRevision3 = False

                    'Parse the second date field
                    malformedfieldname = "Preparation Date"
                    ' These values are set after the date has already been read, so they cover
                    ' only the separator that follows it. A failure reading the date itself is
                    ' reported under the previous field.
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 9
                    malformedfieldmessage = ERR_MSG_DATE_LENGTH

                    Utility.ReadSpaceBetweenFields(strReader)

                    'Parse the licensee name field
                    malformedfieldname = "Licensee"
                    malformedfieldnumber += 1
                    ' Running index is 107 for a revision header (34 + 73) and 96 otherwise (23 +
                    ' 73).
                    malformedfieldstartindex += 73
                    malformedfieldmessage = ERR_MSG_LICENSEE_LENGTH

                    strReader.Read(licensee_name, 0, FIELD_LEN_LICENSEE)
                    Utility.ReadSpaceBetweenFields(strReader)

                    'Parse the contact name
                    malformedfieldname = "Contact"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 73
                    malformedfieldmessage = ERR_MSG_CONTACT_LENGTH

                    strReader.Read(contact, 0, FIELD_LEN_CONTACT) : Utility.ReadSpaceBetweenFields(strReader)

                    'Parse the phone number field
                    malformedfieldname = "Phone Number"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 15
                    ' The phone field is reported at 195 in a revision header (180 + 15), or at
                    ' 184 in a plain one (169 + 15).
                    malformedfieldmessage = ERR_MSG_PHONE_LENGTH

                    strReader.Read(phone_no, 0, FIELD_LEN_PHONE)
                    Utility.ReadSpaceBetweenFields(strReader)

                    'set up charray for first otherLicenseNumber
                    Dim otherLicenseNumber As Char() = New Char(FIELD_LEN_LICENSE_NOS - 1) {}
                    ' Holds any number of trailing license numbers, including none when the line
                    ' ends after the phone field.
                    Dim otherLicenseNumbers As New List(Of String)

                    'Loop to extract othe licenses numbers, if they exist.
                    Do Until strReader.Peek < 0
                        malformedfieldname = "Other Licenses"
                        malformedfieldnumber += 1
                        ' Index and ordinal advance on every pass, blank passes included. For
                        ' example, the first extra license of a revision header is at 209 and the
                        ' second at 223.
                        malformedfieldstartindex += 14
                        malformedfieldmessage = ERR_MSG_LICENSE_LENGTH

                        ' A license cut short by the end of the line fills only part of the
                        ' buffer, so it is cleared first to drop the previous license's characters.
                        Array.Clear(otherLicenseNumber, 0, otherLicenseNumber.Length)
                        strReader.Read(otherLicenseNumber, 0, FIELD_LEN_LICENSE_NOS)

                        'Determine if this is an extra space between records or some other whitespace
                        Dim ReadLicense As String = New String(otherLicenseNumber)
                        ' A chunk of only spaces, such as trailing padding, is dropped, and no
                        ' separator is read after it. Trim removes spaces only, so a partial final
                        ' license is still kept, NUL padding included.
                        If ReadLicense.Trim(New Char() {" "c}).Length <> 0 Then
                            otherLicenseNumbers.Add(New String(otherLicenseNumber))
                            Utility.ReadSpaceBetweenFields(strReader)
                        End If


                    Loop


                    'Create the new file header record object
                    header = New Header(filepath, headerIsRevision3, New String(comp_lic_no), New String(rel_date), New String(licensee_name), New String(contact), New String(phone_no), otherLicenseNumbers)

                Catch ex As ApplicationException
                    ' Row 1 and whatever flag was reached go into the MalformedRow, together with
                    ' the field being read when the exception was raised.
                    header = New MalformedRow(1, headerIsRevision3, malformedfieldname, malformedfieldnumber, malformedfieldstartindex, malformedfieldmessage)
                End Try
            End Using

            ' Never Nothing here: the Header is built at the end of the Try, the Catch covers
            ' ApplicationException, and any other exception leaves the method.
            Return header

        End Function

        ''' <summary>
        ''' Parses one record line: five common fields, then a layout chosen by the record-type
        ''' character, returning a dose, intake or comment record or a MalformedRow. lineNumber is
        ''' ByRef and incremented first, so the caller's counter and the row number given to the
        ''' result always agree.
        ''' </summary>
        Private Shared Function GetRecord(ByRef lineNumber As Integer, ByVal recordString As String, ByVal parent As SubmittedFile, ByVal isRevision3 As Boolean?) As DataRowBase

            'Increment lineNumber
            lineNumber += 1

            'create form5record object to return; initialized to nothing
            Dim rowtoReturn As DataRowBase = Nothing

            'Basic field accounting variables.
            Dim malformedfieldname As String = ""
            ' Same field accounting as GetHeader, with the running index starting at 13. For
            ' example, Record Type is reported at 13 + 4 + 14 + 9 + 2 = 42.
            Dim malformedfieldnumber As Integer = 0
            Dim malformedfieldstartindex As Integer = 0
            Dim malformedfieldmessage As String = String.Empty

            'Convert the record string to a string reader.
            Using strReader As New IO.StringReader(recordString)
                Try
                    'emp_i.d. char array
                    Dim empid As Char() = New Char(FIELD_LEN_EMPLOYEE_ID - 1) {}
                    'id type char array
                    Dim idtype As Char() = New Char(FIELD_LEN_ID_TYPE - 1) {}
                    'comp_lic_no char array
                    Dim comp_lic_no As Char() = New Char(FIELD_LEN_LICENSE_NOS - 1) {}
                    'Prep date char array
                    Dim rel_date As Char() = New Char(FIELD_LEN_DATES - 1) {}
                    'Type char array D = Dose, I = Intake, C = Comment
                    Dim type As Char() = New Char(FIELD_LEN_RECORD_TYPE - 1) {}

                    malformedfieldname = "Employee ID"
                    malformedfieldnumber += 1
                    malformedfieldstartindex = 13
                    malformedfieldmessage = ERR_MSG_EMPID_LENGTH

                    ' As in the header, a short line leaves NUL characters in the unfilled part of
                    ' each buffer rather than failing the Read.
                    strReader.Read(empid, 0, FIELD_LEN_EMPLOYEE_ID)
                    Utility.ReadSpaceBetweenFields(strReader)

                    malformedfieldname = "ID Type"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 4
                    malformedfieldmessage = ERR_MSG_IDTYPE_LENGTH

                    strReader.Read(idtype, 0, FIELD_LEN_ID_TYPE)
                    Utility.ReadSpaceBetweenFields(strReader)

                    malformedfieldname = "Primary License"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 14
                    malformedfieldmessage = ERR_MSG_LICENSE_LENGTH

                    strReader.Read(comp_lic_no, 0, FIELD_LEN_LICENSE_NOS)
                    Utility.ReadSpaceBetweenFields(strReader)

                    malformedfieldname = "Preparation Date"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 9
                    malformedfieldmessage = ERR_MSG_DATE_LENGTH

                    strReader.Read(rel_date, 0, FIELD_LEN_DATES)
                    Utility.ReadSpaceBetweenFields(strReader)

                    malformedfieldname = "Record Type"
                    malformedfieldnumber += 1
                    malformedfieldstartindex += 2
                    malformedfieldmessage = ERR_MSG_RECTYPE_LENGTH

                    ' The record type is read with the other common fields before the layout is
                    ' known, so these five fields are shared by dose, intake and comment rows.
                    strReader.Read(type, 0, FIELD_LEN_RECORD_TYPE)
                    Utility.ReadSpaceBetweenFields(strReader)

                    'Make a new record for the appropriate record type
                    Select Case type(0)
                        ' Only the first character of the type field selects the layout. Any other
                        ' character, including the NUL left by an empty line, goes to Case Else.
                        Case "D"c 'This is a dose record; do...
                            'Dose Record Char Arrays
                            Dim f_name As Char() = New Char(FIELD_LEN_FIRST_NAME - 1) {}
                            Dim f_ini As Char() = New Char(FIELD_LEN_MIDDLE_INIT - 1) {}
                            Dim l_name As Char() = New Char(FIELD_LEN_LAST_NAME - 1) {}
                            Dim sex As Char() = New Char(FIELD_LEN_SEX - 1) {}
                            Dim dob As Char() = New Char(FIELD_LEN_DATES - 1) {}
                            Dim mon_start As Char() = New Char(FIELD_LEN_DATES - 1) {}
                            Dim mon_end As Char() = New Char(FIELD_LEN_DATES - 1) {}
                            Dim reptype As Char() = New Char(FIELD_LEN_REPORT_TYPE - 1) {}
                            Dim exptype As Char() = New Char(FIELD_LEN_EXPOSURE_TYPE - 1) {}
                            Dim edex As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim dde As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim lde As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim sde_wb As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim sde_me As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim cede As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim cde As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim tede As Char() = New Char(FIELD_LEN_DOSE - 1) {}
                            Dim tode As Char() = New Char(FIELD_LEN_DOSE - 1) {}


                            malformedfieldname = "First Name"
                            malformedfieldnumber += 1
                            ' The dose fields continue the running index from 42, so First Name is
                            ' at 68.
                            malformedfieldstartindex += 26
                            malformedfieldmessage = ERR_MSG_FNAME_LENGTH

                            strReader.Read(f_name, 0, FIELD_LEN_FIRST_NAME)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Middle Initial"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_MIDDLE_INIT_LENGTH

                            strReader.Read(f_ini, 0, FIELD_LEN_MIDDLE_INIT)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Last Name"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 26
                            malformedfieldmessage = ERR_MSG_LNAME_LENGTH

                            strReader.Read(l_name, 0, FIELD_LEN_LAST_NAME)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Sex"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_SEX_LENGTH

                            strReader.Read(sex, 0, FIELD_LEN_SEX)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Birthdate"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DATE_LENGTH

                            strReader.Read(dob, 0, FIELD_LEN_DATES)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Monitoring Start"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DATE_LENGTH

                            strReader.Read(mon_start, 0, FIELD_LEN_DATES)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Monitoring End"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DATE_LENGTH

                            strReader.Read(mon_end, 0, FIELD_LEN_DATES)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Report Type"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_REPTYPE_LENGTH

                            strReader.Read(reptype, 0, FIELD_LEN_REPORT_TYPE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Exposure Type"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_EXTYPE_LENGTH

                            strReader.Read(exptype, 0, FIELD_LEN_EXPOSURE_TYPE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            ' GetValueOrDefault treats a missing flag as not revision 3. In older
                            ' files the EDEX buffer stays unfilled and its 9 is not added, so each
                            ' later dose field is reported 9 lower, e.g. TODE at 201 instead of
                            ' 210.
                            If isRevision3.GetValueOrDefault() Then

                                malformedfieldname = "EDEX"
                                malformedfieldnumber += 1
                                malformedfieldstartindex += 9
                                malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                                strReader.Read(edex, 0, FIELD_LEN_DOSE)
                                Utility.ReadSpaceBetweenFields(strReader)
                            End If

                            malformedfieldname = "DDE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(dde, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "LDE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(lde, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "SDE_WB"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(sde_wb, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "SDE_ME"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(sde_me, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "CEDE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(cede, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "CDE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(cde, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "TEDE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(tede, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "TODE"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 9
                            malformedfieldmessage = ERR_MSG_DOSE_LENGTH

                            strReader.Read(tode, 0, FIELD_LEN_DOSE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            ' ReadFile calls GetRecord only after checking that the header's flag
                            ' has a value, so isRevision3.Value does not throw here. For older
                            ' files the unfilled EDEX buffer is still passed.
                            rowtoReturn = New Form5Record_Dose(parent, lineNumber, New String(empid), New String(idtype), New String(comp_lic_no), New String(rel_date), New String(f_name), New String(f_ini), _
                                                               New String(l_name), New String(sex), New String(dob), New String(mon_start), New String(mon_end), New String(reptype), New String(exptype), isRevision3.Value, _
                                                               New String(edex), New String(dde), New String(lde), New String(sde_wb), New String(sde_me), New String(cede), New String(cde), New String(tede), New String(tode))

                        ' The intake fields continue the running index from 42: Radionuclide at
                        ' 52, Class at 54, Mode at 56 and Intake at 67.
                        Case "I"c 'this is an Intake record

                            'Intake Record Char Arrays
                            'Nuclide char arrays
                            Dim nuclide As Char() = New Char(FIELD_LEN_NUCLIDE - 1) {}
                            Dim nuclideclass As Char() = New Char(FIELD_LEN_INCLASS - 1) {}
                            Dim mode As Char() = New Char(FIELD_LEN_MODE - 1) {}
                            Dim intake As Char() = New Char(FIELD_LEN_INTAKE - 1) {}

                            malformedfieldname = "Radionuclide"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 10
                            malformedfieldmessage = ERR_MSG_NUCLIDE_LENGTH

                            strReader.Read(nuclide, 0, FIELD_LEN_NUCLIDE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Class"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_CLASS_LENGTH

                            strReader.Read(nuclideclass, 0, FIELD_LEN_INCLASS)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Mode"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 2
                            malformedfieldmessage = ERR_MSG_MODE_LENGTH

                            strReader.Read(mode, 0, FIELD_LEN_MODE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            malformedfieldname = "Intake"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 11
                            malformedfieldmessage = ERR_MSG_INTAKE_LENGTH

                            strReader.Read(intake, 0, FIELD_LEN_INTAKE)
                            Utility.ReadSpaceBetweenFields(strReader)

                            rowtoReturn = New Form5Record_Intake(parent, lineNumber, New String(empid), New String(idtype), New String(comp_lic_no), New String(rel_date), _
                                                                 New String(nuclide), New String(nuclideclass), New String(mode), New String(intake))
                        ' A comment record holds one wide field, reported at 42 + 241 = 283.
                        Case "C"c 'This is a comment record

                            'Comment Record Char Arrays
                            Dim comment As Char() = New Char(FIELD_LEN_COMMENT - 1) {}

                            malformedfieldname = "Comments"
                            malformedfieldnumber += 1
                            malformedfieldstartindex += 241
                            malformedfieldmessage = ERR_MSG_COMMENT_LENGTH

                            strReader.Read(comment, 0, FIELD_LEN_COMMENT)
                            Utility.ReadSpaceBetweenFields(strReader)

                            rowtoReturn = New Form5Record_Comment(parent, lineNumber, New String(empid), New String(idtype), New String(comp_lic_no), New String(rel_date), New String(comment))
                        Case Else ' Something is wrong with the record type. Return a malformed row.

                            ' Reports the whole line rather than a field, so the ordinal and index
                            ' are reset to 0.
                            malformedfieldname = "Line"
                            malformedfieldnumber = 0
                            malformedfieldstartindex = 0
                            malformedfieldmessage = String.Format(ERR_MSG_RECORD_FORMAT, lineNumber)

                            rowtoReturn = New MalformedRow(lineNumber, isRevision3, malformedfieldname, malformedfieldnumber, malformedfieldstartindex, malformedfieldmessage)
                    End Select

                Catch ex As ApplicationException
                    ' An ApplicationException from any read or separator becomes a MalformedRow
                    ' for the field then in progress. Other exceptions are not caught here and end
                    ' ReadFile.
                    rowtoReturn = New MalformedRow(lineNumber, isRevision3, malformedfieldname, malformedfieldnumber, malformedfieldstartindex, malformedfieldmessage)
                End Try
            End Using

            'Return the row to the reader
            Return rowtoReturn

        End Function

    End Class
End Namespace
