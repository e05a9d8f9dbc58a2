Imports System.ComponentModel
Imports System.Configuration
Imports System.IO
Imports System.Windows
Imports System.Windows.Input

Imports REIRView.Data
Imports REIRView.Data.FileIO
Imports REIRView.WPF

Public Class MainWindowVM
    Implements INotifyPropertyChanged

#Region "Constructors"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only one instance ever exists. The first call builds it and later calls return that same
    ''' object. The constructor is private, so Create is the only way to get an instance.
    ''' </summary>
    Public Shared Function Create() As MainWindowVM
        ' enforeces Singleton
        If _theInstance Is Nothing Then _theInstance = New MainWindowVM()

        Return _theInstance
    End Function

    Private Shared _theInstance As MainWindowVM

#End Region

#Region "Public Properties"

    ' bound to UI text display
    Public ReadOnly Property SelectedFilePath As String
        Get
            ' SubmittedFilePath starts empty, so the prompt shows until a file is chosen.
            If Me.SubmittedFilePath = String.Empty Then Return "Please select a file..."

            Return SubmittedFilePath
        End Get
    End Property

    ' bound to UI text box
    Public Property MonitoringYear() As String
        Get
            Return _MonitoringYear
        End Get

        Set(ByVal value As String)
            _MonitoringYear = value
        End Set
    End Property
    Private _MonitoringYear As String

#End Region

#Region "Public Commands"

    Public ReadOnly Property SelectFileCommand As ICommand
        Get
            ' The command is created on first access and the same instance is returned afterwards,
            ' so bindings share it.
            If _SelectFileCommand Is Nothing Then _SelectFileCommand = New DelegatingCommand(Sub(param) OnSelectFile(), Function(param) CanSelectFile())

            Return _SelectFileCommand
        End Get
    End Property
    Private _SelectFileCommand As ICommand

    ' let user navigate to a file to submit
    Private Sub OnSelectFile()
        ' set up UI
        Dim ofd As New Microsoft.Win32.OpenFileDialog()

        Dim fn As String = String.Empty
        Dim path As String = String.Empty

        ' if last loaded from still contains a path...
        If SubmittedFilePath <> "" Then
            ' use the previous path as the initial file, directory path
            fn = IO.Path.GetFileName(SubmittedFilePath)
            ' This directory comes from the previously selected file, not from settings.
            path = IO.Path.GetDirectoryName(SubmittedFilePath)

            ' make sure directory exists - it may have been removed or mapped differently
            If Not Directory.Exists(path) Then path = MyDocumentsPath

        Else ' use standard settings
            path = MyDocumentsPath
        End If

        ' set properties
        ofd.Filter = "REIRS Data Files|*.dat"
        ' Empty values are skipped so the dialog keeps its own defaults.
        If fn <> "" Then ofd.FileName = fn
        If path <> "" Then ofd.InitialDirectory = path

        ' show dialog
        Dim result? As Boolean = ofd.ShowDialog()

        ' if new file selected
        If result = True Then SubmittedFilePath = ofd.FileName

    End Sub

    Private Function CanSelectFile() As Boolean
        Return True
    End Function

    Public ReadOnly Property SelectFileCommandToolTip As String
        Get
            Return "Select a REIRS data file to validate"
        End Get
    End Property

    Public ReadOnly Property AboutCommand As ICommand
        Get
            If _AboutCommand Is Nothing Then _AboutCommand = New DelegatingCommand(Sub(param) OnAbout(), Function(param) CanAbout())

            Return _AboutCommand
        End Get
    End Property
    Private _AboutCommand As ICommand

    Private Sub OnAbout()
        Dim msg As String = "REIRView validation software is provided to assist MIBENIX licensees in reviewing their electronic data files prior to submission.  REIRView allows the licensee to:"
        msg &= vbCrLf & vbLf & "• Validate the data and format of the submittal in accordance with current regulatory guidance"
        msg &= vbCrLf & "• Review all errors and warnings identified in the submittal "
        msg &= vbCrLf & "• View a summary of the data to verify dose distribution and totals"
        msg &= vbCrLf & vbLf & "Please note that REIRView is provided to facilitate the licensee’s review of the data prior to submittal.  The data file does not have to pass all validations in order to be submitted by the licensee.  Upon review of the results of the REIRView validation, the licensee may determine that the data represent the monitoring results as intended and proceed to submit."
        msg &= vbCrLf & vbLf & "REIRView identifies two types of issues:"
        msg &= vbCrLf & vbLf & "WARNING:  includes problems such as improper formatting, doses above certain MIBENIX dose limits, and identification of potentially invalid dose values. "
        msg &= vbCrLf & vbLf & "ERROR: includes problems such as dose values that are not consistent with other information provided, individual identification numbers that appear invalid, and monitoring periods that are incongruent."
        msg &= vbCrLf & vbLf & "In general, a WARNING may simply indicate an issue that the licensee should be aware of.  An ERROR is likely to indicate an issue that the licensee should address prior to submittal.  As stated above, it is not required that the data file pass all validation tests, but the licensee should certainly review all items prior to submission."
        MessageBox.Show(msg, "About ReirView")
    End Sub

    Private Function CanAbout() As Boolean
        Return True
    End Function

    Public ReadOnly Property AboutCommandToolTip As String
        Get
            Return "About ReirView"
        End Get
    End Property

    Public ReadOnly Property SetRev2Command As ICommand
        Get
            If _SetRev2Command Is Nothing Then _SetRev2Command = New DelegatingCommand(Sub(param) OnSetRev2(), Function(param) CanSetRev2())

            Return _SetRev2Command
        End Get
    End Property
    Private _SetRev2Command As ICommand

    Private Sub OnSetRev2()
        ' _isRev3 starts as Nothing. Once either revision command runs it always holds a value,
        ' and nothing resets it to Nothing.
        _isRev3 = False
    End Sub

    Private Function CanSetRev2() As Boolean
        ' Choosing a revision is allowed only after an existing file has been selected.
        Return File.Exists(SubmittedFilePath)
    End Function

    Public ReadOnly Property SetRev2CommandToolTip As String
        Get
            Return "Indicates the file selected is RG8.7 rev2"
        End Get
    End Property

    Public ReadOnly Property SetRev3Command As ICommand
        Get
            If _SetRev3Command Is Nothing Then _SetRev3Command = New DelegatingCommand(Sub(param) OnSetRev3(), Function(param) CanSetRev3())

            Return _SetRev3Command
        End Get
    End Property
    Private _SetRev3Command As ICommand

    Private Sub OnSetRev3()
        _isRev3 = True
    End Sub

    Private Function CanSetRev3() As Boolean
        Return File.Exists(SubmittedFilePath)
    End Function

    Public ReadOnly Property SetRev3CommandToolTip As String
        Get
            Return "Indicates the file selected is RG8.7 rev3"
        End Get
    End Property

    Public ReadOnly Property SetShowRedactedPII_Command As ICommand
        Get
            If _setShowRedactedPII_Command Is Nothing Then _setShowRedactedPII_Command = New DelegatingCommand(Sub(param) OnSetShowRedactedPII(), Function(param) CanSetShowRedactedPII())

            Return _setShowRedactedPII_Command
        End Get
    End Property
    Private _setShowRedactedPII_Command As ICommand

    Private Sub OnSetShowRedactedPII()
        ' This flips on every call, so it stays in step with a checkbox only if the command fires
        ' exactly once per check or uncheck. It starts False.
        _showRedactedPII = Not _showRedactedPII
    End Sub

    Private Function CanSetShowRedactedPII() As Boolean
        Return True
    End Function

    Public ReadOnly Property SetShowRedactedPII_CommandToolTip As String
        Get
            Return "If you check this box, the resulting error file will show the full Employee ID, instead of the last four digits."
        End Get
    End Property
    Private _showRedactedPII As Boolean

    Public ReadOnly Property ValidateCommand As ICommand
        Get
            If _validateCommand Is Nothing Then _validateCommand = New DelegatingCommand(Sub(param) OnValidate(), Function(param) CanValidate())

            Return _validateCommand
        End Get
    End Property
    Private _validateCommand As ICommand

    Private Sub OnValidate()
        ' show Wait cursor
        Mouse.SetCursor(Cursors.Wait)

        ' Only the four exception types below are caught and reported. Any other exception
        ' propagates. The Finally restores the cursor even on the early Return.
        Try
            ' UI should have verified file existence or prevented this code from being called

            ' if revision checkbox hasn't been checked
            If IsNothing(Me.IsRev3) Then
                MessageBox.Show("Please indicate the file format of the selected file.", "REIRView: Indicate Format")
                Return
            End If

            ' at this point we are sure there is a selected file, and the user knows if it is rev2 or rev3

            ' validate requested file
            Dim sf As SubmittedFile = FileReader.ReadFile(SubmittedFilePath)

            ' check that file indicator matches user indication (skipped when the header broke
            ' after its date, since Header is then Nothing and the reports list the bad line)
            If Me.IsRev3 <> sf.Header?.IsRevision3 Then Throw New HeaderFormattingException("The version number of the file you selected does not match the version number you indicated. REIRView cannot continue.")

            ' write new file outputs (overwrites existing)
            DistributionFileWriter.WriteDistributionFile(sf, DistFilePath)
            ' The distribution file is written first. If this call throws, the new .dst already
            ' sits beside an .err from an earlier run.
            ErrorFileWriter.WriteErrorFile(sf, ErrorFilePath, Me.ShowRedactedPII)

        Catch exHead As HeaderFormattingException
            MessageBox.Show(exHead.Message, "REIRView: Bad Header in File", MessageBoxButton.OK, MessageBoxImage.Hand)

        Catch exRow As RowFormattingException
            MessageBox.Show(exRow.Message, "REIRView: Bad Row in File", MessageBoxButton.OK, MessageBoxImage.Hand)

        Catch exYear As MonitoringYearException
            MessageBox.Show(exYear.Message, "REIRView: Invalid Monitoring Year(s)", MessageBoxButton.OK, MessageBoxImage.Hand)

        Catch exIO As IOException
            ' The input file or an earlier report is open in another program.
            MessageBox.Show(exIO.Message, "REIRView: File in Use", MessageBoxButton.OK, MessageBoxImage.Hand)

        Finally
            ' return the cursor to arrow
            Mouse.SetCursor(Cursors.Arrow)
        End Try
    End Sub

    Private Function CanValidate() As Boolean
        ' Validate needs all three: the selected file still exists on disk, a revision has been
        ' chosen, and the year text is non-empty. The year's content is not checked here.
        Return File.Exists(SubmittedFilePath) AndAlso Me.IsRev3.HasValue AndAlso String.IsNullOrEmpty(MonitoringYear) = False
    End Function

    Public ReadOnly Property SaveCommandToolTip As String
        Get
            Return "Select a REIRS data file to validate"
        End Get
    End Property

    Public ReadOnly Property ViewResultsCommand As ICommand
        Get
            If _ViewResultsCommand Is Nothing Then _ViewResultsCommand = New DelegatingCommand(Sub(param) OnViewResults(), Function(param) CanViewResults())

            Return _ViewResultsCommand
        End Get
    End Property
    Private _ViewResultsCommand As ICommand

    Private Sub OnViewResults()
        ' I _think_ the UI controls this
        ' if it doesn't, at source force .dst name from cached .dat file path
        If File.Exists(DistFilePath) Then System.Diagnostics.Process.Start(DistFilePath)
    End Sub

    Private Function CanViewResults() As Boolean
        ' This is enabled whenever a .dst sits beside the selected file, including one left over
        ' from an earlier run.
        Return File.Exists(DistFilePath)

    End Function

    Public ReadOnly Property ViewResultsCommandToolTip As String
        Get
            Return "View the distribution info for the validated file"
        End Get
    End Property

    Public ReadOnly Property ViewErrorsCommand As ICommand
        Get
            If _ViewErrorsCommand Is Nothing Then _ViewErrorsCommand = New DelegatingCommand(Sub(param) OnViewErrors(), Function(param) CanViewErrors())

            Return _ViewErrorsCommand
        End Get
    End Property
    Private _ViewErrorsCommand As ICommand

    Private Sub OnViewErrors()
        ' I _think_ the UI controls this
        ' if it doesn't, at source force .err name from cached .dat file path
        If File.Exists(ErrorFilePath) Then System.Diagnostics.Process.Start(ErrorFilePath)
    End Sub

    Private Function CanViewErrors() As Boolean
        Return File.Exists(ErrorFilePath)
    End Function

    Public ReadOnly Property ViewErrorsCommandToolTip As String
        Get
            Return "View the errors for the validated file"
        End Get
    End Property

    Public ReadOnly Property OpenREIRViewWebsiteCommand As ICommand
        Get
            If _OpenREIRViewWebsiteCommand Is Nothing Then _OpenREIRViewWebsiteCommand = New DelegatingCommand(Sub(param) OnOpenREIRViewWebsite(), Function(param) CanOpenREIRViewWebsite())

            Return _OpenREIRViewWebsiteCommand
        End Get
    End Property
    Private _OpenREIRViewWebsiteCommand As ICommand

    Private Sub OnOpenREIRViewWebsite()
        System.Diagnostics.Process.Start("http://www.dosereporting.example/viewer.html")
    End Sub

    Private Function CanOpenREIRViewWebsite() As Boolean
        Return True
    End Function

    Public ReadOnly Property OpenREIRViewWebsiteCommandToolTip As String
        Get
            Return "Visit the REIRView website"
        End Get
    End Property

    Public ReadOnly Property OpenLORRATRA_WebsiteCommand As ICommand
        Get
            If _OpenLORRATRA_WebsiteCommand Is Nothing Then _OpenLORRATRA_WebsiteCommand = New DelegatingCommand(Sub(param) OnOpenLORRATRA_Website(), Function(param) CanOpenLORRATRA_Website())

            Return _OpenLORRATRA_WebsiteCommand
        End Get
    End Property
    Private _OpenLORRATRA_WebsiteCommand As ICommand

    Private Sub OnOpenLORRATRA_Website()
        System.Diagnostics.Process.Start("http://www.research-institute.example")
    End Sub

    Private Function CanOpenLORRATRA_Website() As Boolean
        Return True
    End Function

    Public ReadOnly Property OpenLORRATRA_WebsiteCommandToolTip As String
        Get
            Return "Visit the LORRATRA website"
        End Get
    End Property

#End Region

#Region "Private Properties"

    ' used by user to indicate Rev3 or not
    Private ReadOnly Property IsRev3 As Boolean?
        Get
            Return _isRev3
        End Get
    End Property
    Private _isRev3 As Boolean?

    ' enables showing full PII in error file
    Private ReadOnly Property ShowRedactedPII As Boolean
        Get
            Return _showRedactedPII
        End Get
    End Property

    ' access the My Documents path for application settings
    Private Property MyDocumentsPath As String
        Get
            ' The path is resolved once and cached. A saved setting of "?" means no folder has
            ' been stored yet, so the Personal folder is used instead.
            If _myDocumentsPath = "" Then
                ' if setting is out of synch with actual settings - get from Properties
                If My.Settings.LastLLoadedFrom <> "?" Then
                    _myDocumentsPath = My.Settings.LastLLoadedFrom
                Else

                    ' set to SpecialFolder.MyDocuments
                    _myDocumentsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                End If
            End If

            Return _myDocumentsPath
        End Get

        Set(ByVal value As String)
            ' update local path
            _myDocumentsPath = value

            ' update saved path
            My.Settings.LastLLoadedFrom = value
            ' Writes the settings to disk immediately, so the folder survives a crash or abnormal
            ' exit.
            My.Settings.Save()
        End Set
    End Property
    Private _myDocumentsPath As String = String.Empty

    ' handles submitted file path (to enable others re-use the path if needed)
    Private Property SubmittedFilePath As String
        Get
            Return _submittedFilePath
        End Get

        Set(ByVal value As String)
            ' Assigning the same path again does nothing. This avoids rewriting settings and
            ' raising a change event for no reason.
            If String.Equals(_submittedFilePath, value) = False Then
                ' updated cached path
                _submittedFilePath = value

                ' update too cache directory location
                Me.MyDocumentsPath = IO.Path.GetDirectoryName(_submittedFilePath)

                ' notify interface that SelectedFilePath changed
                Me.OnPropertyChanged(Of String)(Function() SelectedFilePath)
            End If
        End Set
    End Property
    Private _submittedFilePath As String = String.Empty

    ' define DstFilePath as same location name of SubmittedFilePath, but .dst is extension
    Private ReadOnly Property DistFilePath As String
        Get
            ' Example: C:\data\site.dat gives C:\data\site.dst. Before a file is chosen the path
            ' is empty, and File.Exists on it returns False. That keeps the view and revision
            ' commands disabled.
            Return Path.ChangeExtension(Me.SubmittedFilePath, ".dst")
        End Get
    End Property

    ' define ErrorFilePath as same location name of SubmittedFilePath, but .err is extension
    Private ReadOnly Property ErrorFilePath As String
        Get
            ' Example: C:\data\site.dat gives C:\data\site.err. Validating again overwrites it.
            Return Path.ChangeExtension(Me.SubmittedFilePath, ".err")
        End Get
    End Property

    ' exception to use if a user entered monitoring year is not valid for the revision of the form
    Private Class MonitoringYearException
        Inherits ApplicationException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

#End Region

#Region "Property Change Notification"

    Public Custom Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        AddHandler(ByVal value As PropertyChangedEventHandler)
            ' Combine appends the handler, and Remove drops the last matching occurrence. Removing
            ' a handler that was never added leaves the list unchanged.
            _propertyChanged = CType([Delegate].Combine(_propertyChanged, value), PropertyChangedEventHandler)
        End AddHandler

        RemoveHandler(ByVal value As PropertyChangedEventHandler)
            _propertyChanged = CType([Delegate].Remove(_propertyChanged, value), PropertyChangedEventHandler)
        End RemoveHandler

        RaiseEvent(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            ' Raising with no subscribers does nothing.
            If _propertyChanged IsNot Nothing Then _propertyChanged.Invoke(sender, e)
        End RaiseEvent
    End Event
    Private _propertyChanged As PropertyChangedEventHandler

    ' calls UI when SelectedFilePath is changed (interface)
    Private Sub OnPropertyChanged(Of T)(ByVal propExpression As Linq.Expressions.Expression(Of Func(Of T)))
        ' obtain testExpr and cast to get Name property
        Dim propInfo As System.Reflection.PropertyInfo = CType(CType(propExpression.Body, Linq.Expressions.MemberExpression).Member, System.Reflection.PropertyInfo)

        ' SelectedFilePath is the only property that raises this. The MonitoringYear setter sends
        ' no notification.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propInfo.Name))
    End Sub

#End Region

End Class
