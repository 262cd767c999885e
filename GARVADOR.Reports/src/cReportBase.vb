Imports System.Threading
Imports GARVADOR.Core
Imports System.IO
Imports System.Reflection
Imports fenvibex.DataTools

''' <summary>
''' Subclasses supply DoReport and MailingListSupported. RunReport raises ReportStarted, then
''' exactly one ReportFinished, then releases the Office COM objects.
''' </summary>
<CLSCompliant(False)> _
Public MustInherit Class cReportBase
    Implements IDisposable

#Region "Members"

    Protected Delegate Sub RunReportDelegate(BringToFront As Boolean)
    Protected m_oApp As IApplication = Nothing
    Protected m_oReportArgs As Specialized.NameValueCollection = Nothing
    Protected m_sReportFileName As String = String.Empty

    ''' <summary>
    ''' Holds a COM reference to Excel's Application object (as an Object) once a report has created it, 
    ''' otherwise it is Nothing 
    ''' </summary>
    ''' <remarks></remarks>
    Protected ExcelApp

    ''' <summary>
    ''' Holds a COM reference to Word's Application object (as an Object) if GetWordApp() has been called, 
    ''' otherwise it is Nothing 
    ''' </summary>
    ''' <remarks></remarks>
    Protected WordApp

    ''' <summary>
    ''' One person gathered by a report. CreateMailingList queues only entries whose
    ''' IncludeInMailingList is still True.
    ''' </summary>
    Protected Structure Consumer
        Dim Person As cPerson
        Dim ReadOnly CarriedOver As Boolean
        Dim ReadOnly NewThisPeriod As Boolean
        Dim IncludeInMailingList As Boolean

        Public Sub New(ByVal _person As cPerson, ByVal _carriedOver As Boolean, ByVal _newThisPeriod As Boolean)
            Person = _person
            CarriedOver = _carriedOver
            NewThisPeriod = _newThisPeriod
            IncludeInMailingList = True
        End Sub

        Public Sub New(ByVal _person As cPerson)
            Person = _person
            CarriedOver = False
            NewThisPeriod = False
            IncludeInMailingList = True
        End Sub

        ''' <summary>
        ''' Returning Nothing from a Structure gives its default value: Person is Nothing and all
        ''' three flags are False, so IsEmpty is True.
        ''' </summary>
        Public Shared Function Empty() As Consumer
            Return Nothing
        End Function

        Public Function IsEmpty() As Boolean
            Return (Person Is Nothing)
        End Function
    End Structure

#Region "ReportArgs Properties/Variables"

    Public ReadOnly Property ReportArgs() As Specialized.NameValueCollection
        Get
            Return m_oReportArgs
        End Get
    End Property

    ''' <summary>
    ''' The name of the txt file report in the local file system. Only files which can / should be saved from the client need a valid ReportFileName.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ReportFileName() As String
        Get
            Return m_sReportFileName
        End Get
    End Property

#Region "Variables shared across many subs."

    ''' <summary>
    ''' Subclasses fill this list, and CreateMailingList reads it. Nothing in this class clears it
    ''' between runs.
    ''' </summary>
    Private m_People As New List(Of Consumer)

    Protected ReadOnly Property People() As List(Of Consumer)
        Get
            Return m_People
        End Get
    End Property

#End Region

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised when the report is started
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ReportStarted()

    ''' <summary>
    ''' Raised when the report has finished 
    ''' (successfully or not, or cancelled)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Event ReportFinished(ByVal sender As Object, ByVal args As ReportFinishedEventArgs)

    ''' <summary>
    ''' When this event is raised, you usually want to
    ''' display what is passed to you in the messagebox.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Event ReportStatusMessage(ByVal msg As String)

    ''' <summary>
    ''' When this event is raised, you usually want to
    ''' display whatever is passed to you in the statusbar.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <remarks></remarks>
    Public Event StatusBarText(ByVal msg As String)

    ''' <summary>
    ''' When this event is raised, you must initialize your
    ''' progress bar to the MaxValue you are given. . .
    ''' </summary>
    ''' <param name="maxVal"></param>
    ''' <remarks></remarks>
    Public Event StatusBarInitProgress(ByVal maxVal As Integer)

    ''' <summary>
    ''' When this event is raised, you must increment your
    ''' progress bar by 1 each time. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Event StatusBarIncreaseProgress()

    Private Sub RaiseEventReportStarted()
        RaiseEvent ReportStarted()
    End Sub
    Private Sub RaiseEventReportFinished(ByVal args As ReportFinishedEventArgs)
        RaiseEvent ReportFinished(Me, args)
    End Sub
    Protected Sub RaiseEventReportStatusMessage(ByVal msg As String)
        RaiseEvent ReportStatusMessage(msg)
    End Sub
    Protected Sub RaiseEventStatusBarText(ByVal msg As String)
        RaiseEvent StatusBarText(msg)
    End Sub
    Protected Sub RaiseEventStatusBarInitProgress(ByVal maxVal As Integer)
        RaiseEvent StatusBarInitProgress(maxVal)
    End Sub
    Protected Sub RaiseEventStatusBarIncreaseProgress()
        RaiseEvent StatusBarIncreaseProgress()
    End Sub

#End Region

#Region "Constructor"

    Public Sub New(ByVal _oApp As IApplication, ByVal _oReportArgs As Specialized.NameValueCollection)
        m_oApp = _oApp
        m_oReportArgs = _oReportArgs
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Launches RunReport on a new thread, returning control back immediately.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RunReportAsync(Optional ByVal BringToFront As Boolean = False)
        'e.g. RunReportAsync()
        'e.g. RunReportAsync(TRUE)

        Dim dlg As New RunReportDelegate(AddressOf RunReport)
        ' The delegate is passed as AsyncState so RunReportCompleted can call EndInvoke on it,
        ' completing the BeginInvoke call.
        Dim cb As New AsyncCallback(AddressOf RunReportCompleted)
        dlg.BeginInvoke(BringToFront, cb, dlg)
    End Sub

    Private Sub RunReportCompleted(ByVal ar As IAsyncResult)
        ' Runs on the thread-pool thread. An exception that escaped RunReport would be rethrown by
        ' EndInvoke here.
        CType(ar.AsyncState, RunReportDelegate).EndInvoke(ar)
    End Sub

    Public Sub RunReport()
        RunReport(False)
    End Sub

    ''' <summary>
    ''' Convert.ToBoolean turns Nothing into False and throws if the value cannot be converted.
    ''' </summary>
    Public Sub RunReport(ByVal BringToFront As Object)
        'e.g. RunReport() -- no parameters
        'e.g. RunReport(TRUE)

        RunReport(Convert.ToBoolean(BringToFront))
    End Sub

    ''' <summary>
    ''' Events are raised on the calling thread. After RunReportAsync that is a pool thread, so UI
    ''' handlers must marshal to the UI thread themselves.
    ''' </summary>
    Public Sub RunReport(ByVal BringToFront As Boolean)
        If m_oApp Is Nothing Then
            Throw New Exception("m_oApp is not initialized; the wrong constructor was called.")
        End If

        ' Set to True only in the Catch blocks and passed to CleanupCOM as killOfficeApps. Office
        ' is closed after a failure or cancel; after success the document stays open.
        Dim cleanFinish As Boolean = False
        'If an unhandled error is thrown we do not want to throw that Exception to the UI, 
        '  as handling it on the UI and handling in hereis pretty much identical code; 
        '  so we don't throw any errors here, leaving that responsibility to the UI 

        Try
            RaiseEventReportStarted()

            DoReport()

            ' A COM error while bringing Office forward does not fail the report. It is sent as a
            ' warning Exception on a successful ReportFinished.
            Dim exceptionThrownTryingToBringOfficeToFront As Exception = Nothing
            Try
                If BringToFront Then Me.BringToFront()
            Catch ex As System.Runtime.InteropServices.COMException
                ' may cause exceptions in DEBUG mode.
                exceptionThrownTryingToBringOfficeToFront = ex
            End Try
            ' This runs after DoReport. If it throws, the outer Catch reports failure and Office
            ' is killed.
            If MailingListSupported Then CreateMailingList()
            If exceptionThrownTryingToBringOfficeToFront Is Nothing Then
                RaiseEventReportFinished(New ReportFinishedEventArgs(True, False))
            Else
                Dim appName As String = "the Office Application"
                If WordApp IsNot Nothing Then appName = "Microsoft Word"
                ' When both Word and Excel are set, Excel's name is used in the message.
                If ExcelApp IsNot Nothing Then appName = "Microsoft Excel"
                RaiseEventReportFinished(New ReportFinishedEventArgs(True, False, _
                New Exception("An error occurred when trying to bring " & appName & " to the front." _
                & Environment.NewLine & "If " & appName & " didn't open, you may need to restart your computer." _
                & Environment.NewLine & "Otherwise, if your report opened successfully, you may ignore this warning.", _
                exceptionThrownTryingToBringOfficeToFront)))
            End If
        Catch tae As ThreadAbortException
            ' The runtime rethrows a ThreadAbortException at the end of this Catch; the Finally
            ' block still runs.
            RaiseEventReportFinished(New ReportFinishedEventArgs(False, True, tae))
            cleanFinish = True
        Catch ex As Exception
            RaiseEventReportFinished(New ReportFinishedEventArgs(False, False, ex))
            cleanFinish = True
        Finally
            'Cleanup what we can; the Microsoft Office apps are only killed if the report did not finish successfully.
            Me.CleanupCOM(cleanFinish)
        End Try
    End Sub

    Protected MustOverride Sub DoReport()

    ''' <summary>
    ''' If this Report type supports a Mailing List, then any ReportArgs["LetterID"] 
    ''' found must be placed in the [Letters Queue] table as necessary.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride ReadOnly Property MailingListSupported() As Boolean

    ''' <summary>
    ''' This method can be called by reports which have a ListID column (containing an LetterID type listID) in their report layouts. 
    ''' Each implementation involves four steps:
    ''' 
    '''     1) As each person is added, capture their PersonID and CommFormatID. We can only send mail to people with valid addresses, and we only look to the preferred address (for now).
    '''     2) As we process each person, when we are setting the ListID value in the autoGenSpot database, built a "Delete from [Letters Queue]" and subsequent "Insert Into [Letters Queue] (PersonID, LetterID, CommFormatID) Values (?,?,?)" statements. 
    '''        The [Letters Queue] table contains a CommFormatID, but that desired contact address is literally a foreign key to the cPerson.PrefAddress object. (Note the CommFormatID is not an enum, it is a variable data value in the database. In other words, the CommFormatID is a foreign key to the cPerson.PrefFormat object.)
    '''     3) Once processing is complete, before returning from the report, all necessary Delete and Insert statements can be run on the autoGenSpot database, *insuring* that the [Letters Queue] table is in sync with the report just completed.  However, we *only* need to do this if ReportArgs["LetterID"] has an ID value; e.g. a mailing list is specified.
    ''' 
    '''   4) If ReportArgs(LetterID] = 0, the report in question is NOT supported (it DC o. DontCare), meaning "No Mailing List was created by this report." In this case, we still have to clear out the [Letters Queue] table or we cannot post any new mail again (e.g. we'd never be able to send about Dental Care to a person, for example, since they were once sent info regarding Parent Participation Meetings. . .)  This will also be a statement in the "Delete from [Letters Queue]" clause; should the LetterID = 0, we will send the delete statement, then do nothing more.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub CreateMailingList()
        ' A missing, non-numeric or zero LetterID leaves [Letters Queue] untouched.
        Dim LetterID As Integer = 0

        If Integer.TryParse(ReportArgs("LetterID"), LetterID) Then
            If LetterID <> 0 Then
                ' RunReport only calls this when MailingListSupported is True, so this check
                ' matters only for direct calls from a subclass.
                If Me.MailingListSupported Then

                    'Step 3) Once processing is complete, before returning from the report, all necessary Delete and Insert statements can be run on the autoGenSpot database, *insuring* that the [Letters Queue] table is in sync with the report just completed. However, we *only* need to do this if ReportArgs["LetterID"] has an ID value; e.g. a mailing list is specified.
                    Dim sSQL As String = "Delete from [Letters Queue]"
                    ' The whole queue is cleared first, so afterwards it holds only the letters of
                    ' this run. The delete and each insert run as separate statements.
                    m_oApp.DataClient.ExecuteNonQuery(sSQL)

                    For Each oConsumer As Consumer In People
                        With oConsumer
                            ' Figure out the CommFormatID. Much easier to just check if this variable bas a value,
                            '   then later on we know we can get the preferred address's CommFormatID. . .
                            If .IncludeInMailingList Then

                                'Step 1
                                If .Person.CommFormatID <> 0 AndAlso Not IsDBNull(.Person.Address) Then
                                    'Step 2
                                    sSQL = "Insert Into [Letters Queue] (PersonID, LetterID, CommFormatID) Values (" _
                                    & .Person.PersonID & _
                                    "," & ReportArgs("LetterID") & _
                                    "," & .Person.CommFormatID & _
                                    ")"
                                    'Step 3
                                    m_oApp.DataClient.ExecuteNonQuery(sSQL)
                                End If
                            End If
                        End With
                    Next
                Else
                    Throw New Exception("A Mailing List Letter ID was specified for a report that does not support creating a mailing list.")
                End If
            End If
        End If
        'Else the LetterID is non-numeric, so we don't need to remove any letter from the Letters Queue; it 
        'should never have been put there in the first place!
    End Sub

    ''' <summary>
    ''' Copies the contents of the template file found in the same namespace as the currently executing Assembly
    '''     into a newly created file in the location specified by outputFileName parameter.
    ''' </summary>
    ''' <param name="templateFileName">The name of the text/report template file.</param>
    ''' <param name="outputFileName">The name of the text/report file to output to.</param>
    ''' <param name="makeDestReadOnly">A boolean flag indicating whether the destination file written out should be copied to the ReadOnly. The default is True.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CreateTemplateCopy(ByVal templateFileName As String, Optional ByVal outputFileName As String = Nothing, Optional ByVal makeDestReadOnly As Boolean = True) As String
        ' Stays empty unless a complete copy is written, so ReportFileName never names a
        ' half-written file.
        m_sReportFileName = String.Empty
        Dim stmTemplate As Stream = GetTemplateStream(templateFileName)

        If stmTemplate IsNot Nothing Then
            Dim destFileName As String = outputFileName
            ' The default destination is the temp folder plus the template name, e.g.
            ' "%TEMP%\report.doc".
            If destFileName = Nothing Then destFileName = Path.GetTempPath() & templateFileName

            Dim count As Integer = 0
            ' Makes at most 10 passes. Each pass clears the read-only flag and tries to delete the
            ' existing file; on an IOException it moves to a new name and checks that one instead.
            While File.Exists(destFileName) And count < 10
                count += 1
                'Remove the Read-Only Attribute, then try to delete.
                Dim attr As FileAttributes = File.GetAttributes(destFileName) And (Not FileAttributes.ReadOnly)
                File.SetAttributes(destFileName, attr)
                Try
                    File.Delete(destFileName)
                    Exit While
                Catch ex As System.IO.IOException
                    ' The suffix is added to the current name, so repeated failures give
                    ' report_01.doc, then report_01_02.doc.
                    destFileName = String.Format("{0}{1}{2}_{3:00}{4}", Path.GetDirectoryName(destFileName), Path.DirectorySeparatorChar, Path.GetFileNameWithoutExtension(destFileName), count, Path.GetExtension(destFileName))
                End Try
            End While

            Dim stmDest As FileStream = Nothing
            Dim bdrTemplate As BinaryReader = Nothing
            Try
                ' CreateNew throws if the file still exists after 10 passes, so an existing file
                ' is never overwritten.
                stmDest = New FileStream(destFileName, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                bdrTemplate = New BinaryReader(stmTemplate)
                bdrTemplate.BaseStream.Position = 0
                ' A VB array bound of 4096 means 4097 bytes; Read and Write use buffer.Length, so
                ' the whole buffer is used.
                Dim buffer(4096) As Byte
                Dim counter As Integer = bdrTemplate.Read(buffer, 0, buffer.Length)
                While (counter > 0)
                    stmDest.Write(buffer, 0, counter)
                    counter = bdrTemplate.Read(buffer, 0, buffer.Length)
                End While
                stmDest.Flush()
            Finally
                If bdrTemplate IsNot Nothing Then bdrTemplate.Close()
                If bdrTemplate Is Nothing Then stmTemplate.Close()
                If stmDest IsNot Nothing Then
                    stmDest.Close()
                    stmDest.Dispose()
                End If
            End Try
            stmTemplate.Close()
            stmTemplate.Dispose()

            If makeDestReadOnly Then
                ' This replaces all other attributes with ReadOnly alone.
                File.SetAttributes(destFileName, FileAttributes.ReadOnly)
            End If
            m_sReportFileName = destFileName
        End If
        Return m_sReportFileName
    End Function

    ''' <summary>
    ''' Any resource name ending with templateFileName matches, so a short name can match a longer
    ''' one; the first match in manifest order wins.
    ''' </summary>
    Protected Shared Function GetTemplateStream(ByVal templateFileName As String) As Stream
        Dim fullTemplateFileName As String = String.Empty

        'get the names of all the embedded resources
        Static resourceNames() As String
        ' Cached once per process in a Static local. GetExecutingAssembly is the assembly that
        ' contains cReportBase, so templates must be embedded there, not in a subclass's assembly.
        If resourceNames Is Nothing Then resourceNames = Assembly.GetExecutingAssembly.GetManifestResourceNames()

        'find the template name among the embedded resources
        For Each rscName As String In resourceNames
            If rscName.EndsWith(templateFileName) Then
                fullTemplateFileName = rscName
                Exit For
            End If
        Next

        'create the report output file
        If fullTemplateFileName = String.Empty Then
            Throw New ArgumentException("The templateFileName '" & templateFileName & "' was not found to be a valid resource.")
        End If
        Return Assembly.GetExecutingAssembly.GetManifestResourceStream(fullTemplateFileName)
    End Function

    ''' <summary>
    ''' Does nothing if no report file was created. retryAttempts counts retries after the first
    ''' try, e.g. 2 allows up to 3 opens of the file.
    ''' </summary>
    Public Sub WriteFileToStream(ByRef outputStream As Stream, Optional ByVal retryAttempts As Integer = 0, Optional ByVal retrySleepSeconds As Integer = 1)
        If m_sReportFileName <> String.Empty Then
            Dim reportFS As FileStream = Nothing
            Dim retry As Boolean = True
            Dim attempts As Integer = 0
            While retry
                Try
                    attempts += 1
                    reportFS = New FileStream(m_sReportFileName, FileMode.Open, FileAccess.Read)
                    Dim buffer(4096) As Byte
                    Dim counter As Integer = 0
                    Do
                        counter = reportFS.Read(buffer, 0, buffer.Length)
                        If counter > 0 Then outputStream.Write(buffer, 0, counter)
                    Loop While counter <> 0
                    retry = False
                Catch ex As IOException
                    If attempts <= retryAttempts Then
                        'sleep then retry again.
                        Thread.Sleep(IIf(retrySleepSeconds < 1, 1, retrySleepSeconds) * 1000)  '1000 milliseconds = 1 second to cause the current thread to sleep.
                    Else
                        retry = False
                    End If
                    ' Once the retries are used up, the IOException goes to the caller.
                    If Not retry Then Throw ex
                Finally
                    If reportFS IsNot Nothing Then
                        reportFS.Close()
                        reportFS.Dispose()
                    End If
                End Try
            End While
        End If
    End Sub

    ''' <summary>
    ''' Word is preferred when both Word and Excel references are set.
    ''' </summary>
    Protected Sub BringToFront()
        If WordApp IsNot Nothing Then
            OfficeAutomation.BringToFront(WordApp)
        Else
            If ExcelApp IsNot Nothing Then
                OfficeAutomation.BringToFront(ExcelApp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cleans up all COM interop objects obtained during the ReportBase's lifetime
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub CleanupCOM(ByVal killOfficeApps As Boolean)
        If ExcelApp IsNot Nothing Then OfficeAutomation.CleanupExcel(Nothing, ExcelApp, Nothing, killOfficeApps)
        If WordApp IsNot Nothing Then OfficeAutomation.CleanupWord(WordApp, killOfficeApps)
    End Sub

#End Region

#Region " IDisposable Support "
    Private disposedValue As Boolean = False

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Office is killed, and the temp report file deleted, only when no IApplication was
            ' supplied. Otherwise both stay for the user.
            CleanupCOM(m_oApp Is Nothing)
            'The Report was written to the temporary file system (at first). We want to delete that file when the ReportBase object is being disposed of.
            ' See GARVADOR.Reports.cReportBase.CreateTemplateCopy for more information.
            'And if m_sReportFileName is nothing, well. there's nothing to do.
            If m_oApp Is Nothing AndAlso m_sReportFileName <> String.Empty Then
                ' File.Delete fails on a read-only file, and CreateTemplateCopy marks the file
                ' read-only by default, so that flag is cleared first.
                Dim attr As FileAttributes = File.GetAttributes(m_sReportFileName) And (Not FileAttributes.ReadOnly)
                File.SetAttributes(m_sReportFileName, attr)
                File.Delete(m_sReportFileName)
            End If
        End If
        ' Set even when the body was skipped, so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub
#End Region
End Class
