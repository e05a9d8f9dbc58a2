Public Module Constants
#Region "MISC MESSAGES AND LENGHTS"
    ''' <summary>
    ''' Message displayed if no validation errors or warnings are found in the submitted data
    ''' </summary>
    Public Const NO_ERRORS_FOUND As String = "No validation errors or warnings were found in the submitted file."
    ''' <summary>
    ''' Error messages specific to header field validation
    ''' </summary>
    Public Const ERR_MSG_HEADER_FORMAT As String = "REIRView cannot read the header and is unable to ensure accurate validation of your file. Make sure your file is formatted correctly. If you need more assistance, please contact system support."
    ''' <summary>
    ''' Error message specific to record field validation
    ''' </summary>
    Public Const ERR_MSG_RECORD_FORMAT As String = "REIRView cannot read the record at line number {0} and is unable to ensure accurate validation of your file. Please contact system support."

    ''' <summary>
    ''' Error message for multiple dose records with overlapping monitoring periods
    ''' </summary>
    Public Const ERR_MSG_MULTIPLE_DOSE_OVERLAP As String = "Multiple dose records with overlapping monitoring periods exist for a given individual. See lines {0} and {1}."
    ''' <summary>
    ''' Error message for multiple dose records with contiguous monitoring periods
    ''' </summary>
    Public Const ERR_MSG_MULTIPLE_DOSE_CONTIG As String = "Multiple dose records with contiguous monitoring periods exist for a given individual. See lines {0} and {1}."
    ''' <summary>
    ''' Error message triggered for any dose record that falls outside the main monitoring year
    ''' </summary>
    Public Const ERR_MSG_MONYEAR_OUTLIER As String = "All records must exist within same monitoring year"
    ''' <summary>
    ''' Error message shown when dose record is associated with no intake record
    ''' </summary>
    Public Const ERR_MSG_CEDE_NO_INTAKE As String = "If a dose record has CEDE value > 0 then there must be a corresponding intake record"
    ''' <summary>
    ''' Error message shown when intake record is associated with no dose record
    ''' </summary>
    Public Const ERR_MSG_INTAKE_NO_CEDE As String = "If a corresponding intake record exists, the dose record's CEDE value must be > 0"
    ''' <summary>
    ''' Record primary license does not match any license number in file header
    ''' </summary>
    Public Const ERR_MSG_LICENSE_NO_MATCH As String = "Record primary license does not match any license number in file header"
    ''' <summary>
    ''' Max length of any license number on header or any primary license number on record lines
    ''' </summary>
    Public Const FIELD_LEN_LICENSE_NOS As Integer = 13
#End Region

#Region "FILE HEADER CONSTANTS"
    ''' <summary>
    ''' Error message shown when primary or additional license field length is < 3
    ''' </summary>
    Public Const ERR_MSG_LICENSE_LENGTH As String = "License numbers must be between 3 and 13 characters long"
    ''' <summary>
    ''' Error message shown when primary or additional license field contains invalid entries
    ''' </summary>
    Public Const ERR_MSG_LICENSE As String = "License numbers may only contain numbers, letters A through Z or hyphen"
    ''' <summary>
    ''' Max length of the revision field
    ''' </summary>
    Public Const FIELD_LEN_REVISION As Integer = 10
    ''' <summary>
    ''' Error message shown when revision field is > 10 char long
    ''' </summary>
    Public Const ERR_MSG_REVISION_LENGTH As String = "Revision field may not contain more than 10 characters"
    ''' <summary>
    ''' Long date fields must be 8 characters
    ''' </summary>
    Public Const FIELD_LEN_DATES As Integer = 8
    ''' <summary>
    ''' Error message shown when a date field does not = 8 characters
    ''' </summary>
    Public Const ERR_MSG_DATE_LENGTH As String = "Date fields must be 8 characters long"
    ''' <summary>
    ''' Error message to warn that entered date is suspiciously in the past
    ''' </summary>
    Public Const ERR_MSG_DATE_1900 As String = "Dates before 1900 are likely not accurate"
    ''' <summary>
    ''' Max size of the licensee name field
    ''' </summary>
    Public Const FIELD_LEN_LICENSEE As Integer = 72
    ''' <summary>
    ''' HEADER: Error message triggered when licensee name field is less than min of 3 chars in length
    ''' </summary>
    Public Const ERR_MSG_LICENSEE_LENGTH As String = "Licensee name must be between 3 and 72 characters long"
    ''' <summary>
    ''' HEADER: Error message triggured when licensee name contains invalid characters
    ''' </summary>
    Public Const ERR_MSG_LICENSEE As String = "Licensee Name contains invalid characters"
    ''' <summary>
    ''' Maximum size of the contact field
    ''' </summary>
    Public Const FIELD_LEN_CONTACT As Integer = 72
    ''' <summary>
    ''' HEADER: Error message triggered when contact field value is less than min of 3 chars in length
    ''' </summary>
    Public Const ERR_MSG_CONTACT_LENGTH As String = "Contact field may contain between 3 and 72 characters"
    ''' <summary>
    ''' HEADER: Error message triggered when contact field contains invalid characters
    ''' </summary>
    Public Const ERR_MSG_CONTACT As String = "Contact field contains invalid characters"
    ''' <summary>
    ''' Maximum size of the phone number field
    ''' </summary>
    Public Const FIELD_LEN_PHONE As Integer = 14
    ''' <summary>
    ''' HEADER: Error message triggered when a phone number field contains less than 10 characters
    ''' </summary>
    Public Const ERR_MSG_PHONE_LENGTH As String = "Phone number must contain between 10 and 14 characters"
    ''' <summary>
    ''' HEADER: Error message triggered when phone number field contains invalid characters
    ''' </summary>
    Public Const ERR_MSG_PHONE As String = "Phone number contains invalid characters"

#End Region

#Region "RECORD DATA CONSTANTS"
    ''' <summary>
    ''' Max size of the employee ID field
    ''' </summary>
    Public Const FIELD_LEN_EMPLOYEE_ID As Integer = 12
    ''' <summary>
    ''' RECORD: Error message triggered when an employee ID field value is less than 3 chars in length
    ''' </summary>
    Public Const ERR_MSG_EMPID_LENGTH As String = "Employee ID must be between 3 and 12 characters long"
    ''' <summary>
    ''' RECORD: Error message triggered if employee ID is not strictly alphanumeric
    ''' </summary>
    Public Const ERR_MSG_EMPID As String = "Employee ID must be alpha-numeric"
    ''' <summary>
    ''' RECORD: Error message triggered if CSID is not a numeric string with a length of 9 chars
    ''' </summary>
    Public Const ERR_MSG_EMPID_CSI As String = "CSI must contain 9 numeric characters"
    ''' <summary>
    ''' RECORD: Error message triggered if SSN is not a numeric string of 9 chars
    ''' </summary>
    Public Const ERR_MSG_EMPID_SSN As String = "SSN must contain 9 numeric characters"
    ''' <summary>
    ''' RECORD: Error message triggered if SSN first 3 numbers are all 0
    ''' </summary>
    Public Const ERR_MSG_EMPID_SSN_F3 As String = "Invalid SSN: first 3 characters may not all be zeros."
    ''' <summary>
    ''' RECORD: Error message triggered if SSN middle 2 numbers are both 0
    ''' </summary>
    Public Const ERR_MSG_EMPID_SSN_M2 As String = "Invalid SSN: middle 2 characters may not both be zeros."
    ''' <summary>
    ''' RECORD: Error message triggered if SSN last 4 numbers are all 0
    ''' </summary>
    Public Const ERR_MSG_EMPID_SSN_L4 As String = "Invalid SSN: last 4 characters may not all be zeros."
    ''' <summary>
    ''' Size constraints for identification type
    ''' </summary>
    Public Const FIELD_LEN_ID_TYPE As Integer = 3
    ''' <summary>
    ''' RECORD: Error message triggered when Identification Type is not 3 chars long
    ''' </summary>
    Public Const ERR_MSG_IDTYPE_LENGTH As String = "ID Type must be 3 characters long"
    ''' <summary>
    ''' RECORD: Error message triggered when Identification Type is not one of ('SSN','PAD','PPN','CSI','IND','WPN','OTH')
    ''' </summary>
    Public Const ERR_MSG_IDTYPE As String = "ID Type must be one of of 'SSN', 'PPN', 'CSI', 'WPN', 'IND', 'PAD' or 'OTH'"
    ''' <summary>
    ''' RECORD: Error message triggered when preparation date is not in the format YYYYMMDD.
    ''' </summary>
    Public Const ERR_MSG_PREP_DATE As String = "Preparation Date is not a valid date in format YYYYMMDD"
    ''' <summary>
    ''' RECORD: Error message triggered when preparation date value is later than the date of validation
    ''' </summary>
    Public Const ERR_MSG_PREP_DATE_TODAY As String = "Preparation Date cannot fall after today's date"
    ''' <summary>
    ''' Required length of recodtype field
    ''' </summary>
    Public Const FIELD_LEN_RECORD_TYPE As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when RecordType value is not exactly 1 char long
    ''' </summary>
    Public Const ERR_MSG_RECTYPE_LENGTH As String = "RecordType must be 1 character long"
    ''' <summary>
    ''' Required parametes for the First Name field
    ''' </summary>
    Public Const FIELD_LEN_FIRST_NAME As Integer = 25
    ''' <summary>
    ''' RECORD: Error message triggered when FirstName length = 0
    ''' </summary>
    Public Const ERR_MSG_FNAME As String = "FirstName must be between 1 and 25 characters in length"
    ''' <summary>
    ''' RECORD: Error message triggered when FirstName length > 25
    ''' </summary>
    Public Const ERR_MSG_FNAME_LENGTH As String = "FirstName must be < 25 characters in length"
    ''' <summary>
    ''' RECORD: Warning message triggered when FirstName contains keywords
    ''' </summary>
    Public Const ERR_MSG_FNAME_TRAIN As String = "Value of FirstName may indicate test data"
    ''' <summary>
    ''' RECORD: Error message triggered when FirstName contains invalid characters
    ''' </summary>
    Public Const ERR_MSG_FNAME_CHARS As String = "FirstName may only contain letters A-Z"
    ''' <summary>
    ''' Max size of the middle initial field
    ''' </summary>
    Public Const FIELD_LEN_MIDDLE_INIT As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when MiddleInitial is > 1 char in length
    ''' </summary>
    Public Const ERR_MSG_MIDDLE_INIT_LENGTH As String = "MiddleInitial may not be more than 1 character"
    ''' <summary>
    ''' RECORD: Error message triggered when MiddleInitial contains invalid char
    ''' </summary>
    Public Const ERR_MSG_MIDDLE_INIT As String = "If supplied, middle initial may only contain letters A-Z"
    ''' <summary>
    ''' Required parameters for the last name field
    ''' </summary>
    Public Const FIELD_LEN_LAST_NAME As Integer = 25
    ''' <summary>
    ''' RECORD: Error message triggered when LastName has length = 0
    ''' </summary>
    Public Const ERR_MSG_LNAME As String = "LastName must be between 2 and 25 characters in length"
    ''' <summary>
    ''' RECORD: Error message triggered when LastName has length > 25
    ''' </summary>
    Public Const ERR_MSG_LNAME_LENGTH As String = "LastName must be < 25 characters in length"
    ''' <summary>
    ''' RECORD: Warning message triggered when last name contains keywords
    ''' </summary>
    Public Const ERR_MSG_LNAME_TRAIN As String = "Value of LastName may indicate test data"
    ''' <summary>
    ''' RECORD: Error message triggered when LastName contains invalid characters
    ''' </summary>
    Public Const ERR_MSG_LNAME_CHARS As String = "LastName may only contain letters, hyphen and spaces"
    ''' <summary>
    ''' RECORD: Error message triggered when last name contains decimal point
    ''' </summary>
    Public Const ERR_MSG_LNAME_DECIMALS As String = "Invalid decimal found in last name"
    ''' <summary>
    ''' Length of the Sex field
    ''' </summary>
    Public Const FIELD_LEN_SEX As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when sex length is not 1 char
    ''' </summary>
    Public Const ERR_MSG_SEX_LENGTH As String = "Sex field must not be > 1 character"
    ''' <summary>
    ''' RECORD: Error message triggered when sex is not 'M','F' or 'U'
    ''' </summary>
    Public Const ERR_MSG_SEX As String = "If Sex is indicated, value must be 'M', 'F', or 'U'"
    ''' <summary>
    ''' RECORD: Error message triggered when DOB is not a valid date in format YYYYMMDD
    ''' </summary>
    Public Const ERR_MSG_DOB As String = "Birthdate is not a valid date in format YYYYMMDD"
    ''' <summary>
    ''' RECORD: Error message triggered when DOB does not precede end date of monitoring period
    ''' </summary>
    Public Const ERR_MSG_DOB_MONPER As String = "Birthdate should fall before end of monitoring period"
    ''' <summary>
    ''' RECORD: Error message triggered when the calculated age during the entire monitoring period is less than 18
    ''' </summary>
    Public Const ERR_MSG_DOB_MINOR As String = "Age during monitoring period was < 18 (minors have different dose requirements)"
    ''' <summary>
    ''' RECORD: Error message triggered when the calculated age at the end of the monitoring period range is > 80 years
    ''' </summary>
    Public Const ERR_MSG_DOB_AGE As String = "Age > 80 YO indicates possible error in birthdate"
    ''' <summary>
    ''' RECORD: Error message triggered when monitoring start date is not a valid date in the format YYYYMMDD
    ''' </summary>
    Public Const ERR_MSG_MONSTART As String = "Monitoring start is not a valid date in format YYYYMMDD"
    ''' <summary>
    ''' RECORD: Error message triggered when the monitoring start date falls after the prep date
    ''' </summary>
    Public Const ERR_MSG_MONSTART_PREPDATE As String = "MonitoringStart must fall before the record preparation date"
    ''' <summary>
    ''' RECORD: Error message triggered when monitoring end date is not a valid date in the format YYYYMMDD
    ''' </summary>
    Public Const ERR_MSG_MONEND As String = "Monitoring end is not a valid date in format YYYYMMDD"
    ''' <summary>
    ''' RECORD: Error message triggered when the monitoring end date falls after the prep date
    ''' </summary>
    Public Const ERR_MSG_MONEND_AFTER_PREPDATE As String = "Monitoring end date must fall before the record preparation date"
    ''' <summary>
    ''' RECORD: Error message triggered when monitoring period end date is not after monitoring period start date 
    ''' </summary>
    Public Const ERR_MSG_MONPER_DATE_ORDER As String = "Monitoring period end date must fall later than monitoring period start date"
    ''' <summary>
    ''' RECORD: Error message triggered when the monitoring period extends beyond 13 months
    ''' </summary>
    Public Const ERR_MSG_MONPER_DURATION As String = "Monitoring period > 13 months"
    ''' <summary>
    ''' Exact length of the ReportType field
    ''' </summary>
    Public Const FIELD_LEN_REPORT_TYPE As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when reporting type length is > 1
    ''' </summary>
    Public Const ERR_MSG_REPTYPE_LENGTH As String = "Report type field must not be longer than 1 character"
    ''' <summary>
    ''' RECORD: Error message triggered when reporting type is not 'R' or 'E'
    ''' </summary>
    Public Const ERR_MSG_REPTYPE As String = "Report Type must be 'R' or 'E'"
    ''' <summary>
    ''' RECORD: Warning message triggered upon an estimated dose
    ''' </summary>
    Public Const ERR_MSG_REPTYPE_EST As String = "Reported dose is an estimate"
    ''' <summary>
    ''' Exact length of the Exposure Type field
    ''' </summary>
    Public Const FIELD_LEN_EXPOSURE_TYPE As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when the exposure type length is > 1
    ''' </summary>
    Public Const ERR_MSG_EXTYPE_LENGTH As String = "Exposure type field must not be longer than 1 character"
    ''' <summary>
    ''' RECORD: Error message triggered when exposure type is not 'R' or 'P'
    ''' </summary>
    Public Const ERR_MSG_EXTYPE As String = "Exposure Type must be 'R' or 'P'"
    ''' <summary>
    ''' Max length of a dose field
    ''' </summary>
    Public Const FIELD_LEN_DOSE As Integer = 8
    ''' <summary>
    ''' RECORD: Error message triggered when a dose field length is > 8 char
    ''' </summary>
    Public Const ERR_MSG_DOSE_LENGTH As String = "Dosage fields may not be longer than 8 characters"
    ''' <summary>
    ''' RECORD: Error message triggered when dose value is > 999.999
    ''' </summary>
    Public Const ERR_MSG_DOSE_MAX_VALUE As String = "Value of dosage fields must be less than 999.999"
    ''' <summary>
    ''' RECORD: Error message triggered if dose value is missing one or more decimals
    ''' </summary>
    Public Const ERR_MSG_DOSE_DECIMALS As String = "Decimal values for dosage fields must have 1 to 3 decimal places"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric EDEX value is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_EDEX As String = "EDEX must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric EDEX value suggests potential error
    ''' </summary>
    Public Const ERR_MSG_EDEX_HIGH As String = "If numeric, EDEX should be < 5.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric DDE value is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_DDE As String = "DDE must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric DDE value suggests potential error
    ''' </summary>
    Public Const ERR_MSG_DDE_HIGH As String = "If numeric, DDE should be < 5.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric LDE values is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_LDE As String = "LDE must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric LDE value suggests a potential error
    ''' </summary>
    Public Const ERR_MSG_LDE_HIGH As String = "If numeric, LDE should be < 15.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric SDE_ME values is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_SDE_ME As String = "SDE_ME must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric SDE_ME values suggests a potential error
    ''' </summary>
    Public Const ERR_MSG_SDE_ME_HIGH As String = "If numeric, SDE_ME should be < 50.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric SDE_WB values is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_SDE_WB As String = "SDE_WB must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric SDE_WB values suggests a potential error
    ''' </summary>
    Public Const ERR_MSG_SDE_WB_HIGH As String = "If numeric, SDE_WB should be < 50.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric CEDE values is <=0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_CEDE As String = "CEDE must be 'ND' or 'NR' or else a numeric value > zero"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric CEDE value suggests potential error
    ''' </summary>
    Public Const ERR_MSG_CEDE_HIGH As String = "If numeric, CEDE should be < 5.0"
    ''' <summary>
    ''' RECORD: Error message triggered if CEDE value is >= 1.0 and CDE value is not > zero
    ''' </summary>
    Public Const ERR_MSG_CEDE_CDE As String = "IF CEDE >= 1.0 then CDE must be > zero"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric CDE values is <=0 or not 'ND', 'NR', or 'NC'
    ''' </summary>
    Public Const ERR_MSG_CDE As String = "CDE must be positive numeric value, or else 'ND' or 'NR' or 'NC'"
    ''' <summary>
    ''' RECORD: Error message triggered when CDE = 'NC' and TODE is not also 'NC'
    ''' </summary>
    Public Const ERR_MSG_CDE_NC As String = "If CDE = 'NC' then TODE must also = 'NC'"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric CDE values suggests a potential error
    ''' </summary>
    Public Const ERR_MSG_CDE_HIGH As String = "If numeric, CDE should be < 50"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric TEDE value is <0.0 or not 'ND' or 'NR'
    ''' </summary>
    Public Const ERR_MSG_TEDE As String = "TEDE must be positive numeric value, or else 'ND' or 'NR'"
    ''' <summary>
    ''' RECORD: Warning message triggered when numeric TEDE value suggests potential error
    ''' </summary>
    Public Const ERR_MSG_TEDE_HIGH As String = "Numeric TEDE values should be < 5.0"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric TEDE does not = EDEX + CEDE
    ''' </summary>
    Public Const ERR_MSG_TEDE_SUM_EDEX As String = "TEDE must = EDEX + CEDE"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric TEDE does not = DDE + CEDE
    ''' </summary>
    Public Const ERR_MSG_TEDE_SUM As String = "TEDE must = DDE + CEDE"
    ''' <summary>
    ''' RECORD: Error message triggered when EDEX = ND and CEDE = NR but TEDE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_1 As String = "If EDEX = ND and CEDE = NR, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when EDEX = NR and CEDE = ND but TEDE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_2 As String = "If EDEX = NR and CEDE = ND, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when EDEX = ND and CEDE = ND but TEDE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_3 As String = "If EDEX = ND and CEDE = ND, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when EDEX = NR and CEDE = NR but TEDE is not = NR
    ''' </summary>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_4 As String = "If EDEX = NR and CEDE = NR, then TEDE must = NR"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = ND and CEDE = NR but TEDE is not = ND
    ''' </summary>
    ''' <remarks>For data with rev=Rev2 or later</remarks>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_1_REV2 As String = "If DDE = ND and CEDE = NR, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = NR and CEDE = ND but TEDE is not = ND
    ''' </summary>
    ''' <remarks>For data with rev=Rev2 or later</remarks>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_2_REV2 As String = "If DDE = NR and CEDE = ND, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = ND and CEDE = ND but TEDE is not = ND
    ''' </summary>
    ''' <remarks>For data with rev=Rev2 or later</remarks>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_3_REV2 As String = "If DDE = ND and CEDE = ND, then TEDE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = NR and CEDE = NR but TEDE is not = NR
    ''' </summary>
    ''' <remarks>For data with rev=Rev2 or later</remarks>
    Public Const ERR_MSG_TEDE_NR_ND_MATH_4_REV2 As String = "If DDE = NR and CEDE = NR, then TEDE must = NR"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric TODE value is <=0 or not 'ND' or 'NR' or 'NC'
    ''' </summary>
    Public Const ERR_MSG_TODE As String = "TODE must be positive numeric value, or else 'ND' or 'NR' or 'NC'"
    ''' <summary>
    ''' RECORD: Error message triggered when TODE = 'NC' and CDE is not also 'NC'
    ''' </summary>
    Public Const ERR_MSG_TODE_NC As String = "If TODE = 'NC' Then CDE must = 'NC'"
    ''' <summary>
    ''' RECORD: Error message triggered when numeric TODE does not = DDE + CDE
    ''' </summary>
    Public Const ERR_MSG_TODE_SUM As String = "TODE must = DDE + CDE"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = NR and CDE = ND but TODE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TODE_NR_ND_MATH_1 As String = "If DDE = NR and CDE = ND, then TODE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = ND and CDE = NR but TODE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TODE_NR_ND_MATH_2 As String = "If DDE = ND and CDE = NR, then TODE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = ND and CDE = ND but TODE is not = ND
    ''' </summary>
    Public Const ERR_MSG_TODE_NR_ND_MATH_3 As String = "If DDE = ND and CDE = ND, then TODE must = ND"
    ''' <summary>
    ''' RECORD: Error message triggered when DDE = NR and CDE = NR but TODE is not = NR
    ''' </summary>
    Public Const ERR_MSG_TODE_NR_ND_MATH_4 As String = "If DDE = NR and CDE = NR, then TODE must = NR"
    ''' <summary>
    ''' Length of the Nuclide field
    ''' </summary>
    Public Const FIELD_LEN_NUCLIDE As Integer = 9
    ''' <summary>
    ''' RECORD: Error message triggered if nuclide abbreviation is not a valid ICRP78 nuclide
    ''' </summary>
    Public Const ERR_MSG_NUCLIDE As String = "Nuclide is not valid"
    ''' <summary>
    ''' RECORD: Error message triggered when nuclide string value is > 8
    ''' </summary>
    Public Const ERR_MSG_NUCLIDE_LENGTH As String = "Nuclide field may not be longer than 8 characters"
    ''' <summary>
    ''' Length of the Inclass field
    ''' </summary>
    Public Const FIELD_LEN_INCLASS As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when class is not 'D','Y','W','F','M','S','V','J','G' or 'O'
    ''' </summary>
    Public Const ERR_MSG_CLASS_VALUE As String = "Class must be one of 'D', 'Y', 'W', 'F', 'M', 'S', 'V', 'J', 'G' or 'O'"
    ''' <summary>
    ''' RECORD: Error message triggered when class is not 'D','Y','W','F','M','S' or 'V' AND mode is 'H'
    ''' </summary>
    Public Const ERR_MSG_CLASS_MODE_H As String = "Invalid Class for intake record. If Mode is 'H' then Class must be one of 'D' or 'Y' or 'W' or 'F' or 'M' or 'S' or 'V'"
    ''' <summary>
    ''' RECORD: Error message triggered when Class is not 'O' AND mode is 'B'
    ''' </summary>
    Public Const ERR_MSG_CLASS_MODE_B As String = "Invalid Class for intake record. If Mode is 'B' then Class must be 'O'"
    ''' <summary>
    ''' RECORD: Error message triggered when Class is not 'J' AND mode is 'J'
    ''' </summary>
    Public Const ERR_MSG_CLASS_MODE_J As String = "Invalid Class for intake record. If Mode is 'J' then Class must be 'J'"
    ''' <summary>
    ''' RECORD: Error message triggered when Class is not 'G' AND mode is 'G'
    ''' </summary>
    Public Const ERR_MSG_CLASS_MODE_G As String = "Invalid Class for intake record. If Mode is 'G' then Class must be 'G'"
    ''' <summary>
    ''' RECORD: Error message triggered when class length is > 1
    ''' </summary>
    Public Const ERR_MSG_CLASS_LENGTH As String = "Class field may not be longer than 1 character"
    ''' <summary>
    ''' Length of the mode field
    ''' </summary>
    Public Const FIELD_LEN_MODE As Integer = 1
    ''' <summary>
    ''' RECORD: Error message triggered when mode length > 1
    ''' </summary>
    Public Const ERR_MSG_MODE_LENGTH As String = "Mode field may not be longer than 1 character"
    ''' <summary>
    ''' RECORD: Error message triggered when mode is not 'H', 'B', 'J' or 'G'
    ''' </summary>
    Public Const ERR_MSG_MODE_INVALID As String = "Invalid Mode, must be one of 'H' or 'B' or 'J' or 'G'"
    ''' <summary>
    ''' Length of the intake field
    ''' </summary>
    Public Const FIELD_LEN_INTAKE As Integer = 10
    ''' <summary>
    ''' RECORD: Error message triggered when intake is 'missing or blank'
    ''' </summary>
    Public Const ERR_MSG_INTAKE_REQUIRED As String = "Intake field is required"
    ''' <summary>
    ''' RECORD: Error message triggered when intake length is > 9
    ''' </summary>
    Public Const ERR_MSG_INTAKE_LENGTH As String = "Intake field may not be longer than 9 characters"
    ''' <summary>
    ''' RECORD: Error message triggered when the intake value is not a positive number
    ''' </summary>
    Public Const ERR_MSG_INTAKE_POSITIVE_NUM As String = "Intake does not appear to be a valid number"
    ''' <summary>
    ''' Length of the Comment field
    ''' </summary>
    Public Const FIELD_LEN_COMMENT As Integer = 240
    ''' <summary>
    ''' RECORD: Error message triggered if the comments field contains non-ASCII chars
    ''' </summary>
    Public Const ERR_MSG_COMMENT_ASCII As String = "Comments field may only contain ASCII characters"
    ''' <summary>
    ''' RECORD: Error message triggered if the comment length is > 240
    ''' </summary>
    Public Const ERR_MSG_COMMENT_LENGTH As String = "Comments field may not be longer than 240 characters"
#End Region

End Module
