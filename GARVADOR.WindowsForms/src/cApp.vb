Imports fenvibex.DataTools
Imports GARVADOR.Core
Imports System.IO
Imports System.Xml
Imports System.Configuration
Imports System.Threading
Imports System.Reflection
Imports fenvibex.VersionCheck.Core

''' <summary>
''' Application-wide context behind IApplication. It merges a per-user XML config with defaults
''' embedded in the entry assembly, opens a SQL or Access data client, identifies the user and loads
''' site values from the database. It also offers remote help, spell checking and version checks.
''' Call GetSettings before SetupDataClient, which then runs CheckUser and GetValues; Init does both
''' in that order. The SiteID, FileServerVersion, InstallationDirectory and FTP setters write to the
''' database at once, so a data client must exist before they are set.
''' </summary>
Public Class cApp
    Implements GARVADOR.Core.IApplication

    ''' <summary>
    ''' Lowest matching I&amp;R service ID chosen by GetValues; the class only reads it after that.
    ''' </summary>
    Private m_iIandRServiceID As Integer
    ''' <summary>
    ''' Counter that starts at 0 and is changed only through AnonIandRAdded; nothing in this class
    ''' increments it.
    ''' </summary>
    Private m_iAnonIandRAdded As Integer = 0
    ''' <summary>
    ''' PersonID of the "Contact Anonymous" placeholder person, looked up or created by GetValues.
    ''' </summary>
    Private m_iAnonPersonID As Integer
    ''' <summary>
    ''' StateID from the first [Site Profile] row, or 0 when that value is null; values at or above
    ''' 100 are the ApplicationState members rather than postal states.
    ''' </summary>
    Private m_iState As Integer
    ''' <summary>
    ''' Column name to value map built from the single "Defaults" config row; GetSettings replaces
    ''' it and SaveSettings writes it back.
    ''' </summary>
    Private m_hshDefaults As Hashtable
    Private m_bIsReplica As Boolean = False
    Private m_sSQLServer As String = Nothing
    Private m_sSQLDb As String = Nothing
    Private m_sSQLUser As String = Nothing
    Private m_sSQLPassword As String = Nothing
    Private m_sAccessPath As String = Nothing
    ''' <summary>
    ''' Assigning Nothing to an enum field gives its zero value, so ServerType starts at whatever
    ''' DatabaseType member is 0 until GetSettings parses the config.
    ''' </summary>
    Private m_ServerType As DatabaseType = Nothing
    Private m_bSQLWindowsAuth As Boolean = False
    Private m_sInstallationDirectory As String = Nothing
    Private m_sFtpUsername As String = Nothing
    Private m_sFtpPassword As String = Nothing
    Private m_nSiteID As Integer = 0
    ''' <summary>
    ''' Minimum file server version handed to frmConnect when the connection dialog is shown.
    ''' </summary>
    Private m_dMinFileServerVersion As Decimal = 4
    ''' <summary>
    ''' Form name to Drawing.Size map read from the "FormSizes" config table and written back by
    ''' SaveSettings.
    ''' </summary>
    Private m_oDefaultFormSizes As Hashtable
    ''' <summary>
    ''' Cache for the embedded default config, filled on first use by DefaultSettings; its schema is
    ''' the template for both merging and saving.
    ''' </summary>
    Private m_dsDefaultSettings As DataSet = Nothing
    Private m_oUser As cDatabaseUser
    Private m_nUserLevel As Integer = 0
    ''' <summary>
    ''' Replaced by SetupDataClient, RefreshConnection or the registry fallback; every
    ''' database-writing setter and GetValues go through it.
    ''' </summary>
    Private m_oDataclient As CDataClientBase
    ''' <summary>
    ''' Set to True by GetValues from the last three digits of SiteID; GetValues never sets it back
    ''' to False.
    ''' </summary>
    Private m_bIsP2P As Boolean = False

    ''' <summary>
    ''' Raised at the end of SetupDataClient with its final result, False included; exceptions that
    ''' SetupDataClient rethrows skip it.
    ''' </summary>
    Public Event DataSourceInitialized(sender As cApp, success As Boolean)

    ''' <summary>
    ''' Values of State that stand for an application rather than a postal state (those are 1 to 50,
    ''' GARVADOR.Core.Constants.States; -1 and 0 mean none is chosen).
    ''' </summary>
    Public Enum ApplicationState
        PmhApp = 100
    End Enum

    Public Property SQLWindowsAuth() As Boolean
        Get
            Return m_bSQLWindowsAuth
        End Get
        Set(ByVal Value As Boolean)
            m_bSQLWindowsAuth = Value
        End Set
    End Property

    Public Property SQLServer() As String Implements IApplication.SQLServer
        Get
            Return m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Public Property SQLDb() As String Implements IApplication.SQLDb
        Get
            Return m_sSQLDb
        End Get
        Set(ByVal Value As String)
            m_sSQLDb = Value
        End Set
    End Property

    Public Property SQLUser() As String
        Get
            Return m_sSQLUser
        End Get
        Set(ByVal Value As String)
            m_sSQLUser = Value
        End Set
    End Property

    Public Property SQLPassword() As String
        Get
            Return m_sSQLPassword
        End Get
        Set(ByVal Value As String)
            m_sSQLPassword = Value
        End Set
    End Property

    Public Property AccessPath() As String Implements IApplication.AccessPath
        Get
            Return m_sAccessPath
        End Get
        Set(ByVal Value As String)
            m_sAccessPath = Value
        End Set
    End Property

    Public Property ServerType() As DatabaseType Implements IApplication.ServerType
        Get
            Return m_ServerType
        End Get
        Set(ByVal Value As DatabaseType)
            m_ServerType = Value
        End Set
    End Property

    ''' <summary>
    ''' Folder of the Access database plus "Setup" and a trailing separator, e.g. AccessPath
    ''' "D:\share\main.mdb" gives "D:\share\Setup\".
    ''' </summary>
    Public ReadOnly Property GarvadorSetupDirectory() As String
        Get
            Return Path.GetDirectoryName(Me.AccessPath) & Path.DirectorySeparatorChar & "Setup" & Path.DirectorySeparatorChar
        End Get
    End Property

    Public ReadOnly Property CustomGarvadorClient As Boolean Implements IApplication.CustomGarvadorClient
        Get
            ' True for exactly one site ID value and False for every other.
            Return Me.SiteID = 310001
        End Get
    End Property

    Public Property SiteID() As Integer Implements IApplication.SiteID
        Get
            Return m_nSiteID
        End Get
        Set(ByVal value As Integer)
            ' Writes only on change, so setting the current value again issues no update; the
            ' field changes before the update runs, so a failed update leaves memory and database
            ' differing.
            If m_nSiteID <> value Then
                m_nSiteID = value
                Me.DataClient.ExecuteNonQuery("update SiteID set SiteID = " & value.ToString)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared Object so it stays Nothing until GetValues reads a Version; the Decimal getter
    ''' converts Nothing to 0.
    ''' </summary>
    Dim m_dFileServerVersion As Object
    Public Property FileServerVersion() As Decimal Implements IApplication.FileServerVersion
        Get
            Return m_dFileServerVersion
        End Get
        Set(ByVal value As Decimal)
            m_dFileServerVersion = value
            ' Invariant culture keeps a '.' decimal point in the SQL literal, so 4.5 is sent as
            ' "4.5" even where the local culture writes "4,5"; the same value is kept in step in
            ' three tables.
            Me.DataClient.ExecuteNonQuery("update [Site Profile] set FileServer = " & value.ToString(Globalization.CultureInfo.InvariantCulture))
            Me.DataClient.ExecuteNonQuery("update SiteID set Version = " & value.ToString(Globalization.CultureInfo.InvariantCulture))
            Me.DataClient.ExecuteNonQuery("update Version set VersionNumber = " & value.ToString(Globalization.CultureInfo.InvariantCulture))
        End Set
    End Property

    Public Property InstallationDirectory() As String
        Get
            Return m_sInstallationDirectory
        End Get
        Set(value As String)
            ' Three cases: a changed non-empty value is quoted and stored, a changed empty value
            ' writes Null and keeps "" in memory, and an unchanged value does nothing. VB string
            ' comparison treats Nothing and "" as equal, so clearing a value that was never loaded
            ' issues no update.
            If m_sInstallationDirectory <> value AndAlso value.Length > 0 Then
                m_sInstallationDirectory = value
                Me.DataClient.ExecuteNonQuery("update SiteID set InstallationDirectory = " & CDataClientBase.Quote(value))
            ElseIf m_sInstallationDirectory <> value AndAlso value.Length = 0 Then
                Me.DataClient.ExecuteNonQuery("update SiteID set InstallationDirectory = Null")
                m_sInstallationDirectory = ""
            End If
        End Set
    End Property

    Public Property FtpUsername() As String
        Get
            Return m_sFtpUsername
        End Get
        Set(value As String)
            ' Same three-way rule as InstallationDirectory, applied to the FTPUser column.
            If m_sFtpUsername <> value AndAlso value.Length > 0 Then
                m_sFtpUsername = value
                Me.DataClient.ExecuteNonQuery("update SiteID set FTPUser = " & CDataClientBase.Quote(value))
            ElseIf m_sFtpUsername <> value AndAlso value.Length = 0 Then
                Me.DataClient.ExecuteNonQuery("update SiteID set FTPUser = Null")
                m_sFtpUsername = ""
            End If
        End Set
    End Property

    Public Property FtpPassword() As String
        Get
            Return m_sFtpPassword
        End Get
        Set(value As String)
            ' Same three-way rule as InstallationDirectory, applied to the FTPPass column.
            If m_sFtpPassword <> value AndAlso value.Length > 0 Then
                m_sFtpPassword = value
                Me.DataClient.ExecuteNonQuery("update SiteID set FTPPass = " & CDataClientBase.Quote(value))
            ElseIf m_sFtpPassword <> value AndAlso value.Length = 0 Then
                Me.DataClient.ExecuteNonQuery("update SiteID set FTPPass = Null")
                m_sFtpPassword = ""
            End If
        End Set
    End Property

    Public ReadOnly Property DisplayVersion() As String Implements IApplication.DisplayVersion
        Get
            With My.Application.Info.Version
                Return String.Format("{0:#0}.{1:#0}", .Major, .Minor)
            End With
        End Get
    End Property

    Public ReadOnly Property ApplicationTitle() As String
        Get
            ' Product name from the assembly attributes followed by DisplayVersion, used as a
            ' caption prefix in error boxes.
            Return My.Application.Info.ProductName & " " & Me.DisplayVersion
        End Get
    End Property

    Public ReadOnly Property Defaults() As Hashtable
        Get
            ' Created on first access so callers can add entries before GetSettings has run.
            If m_hshDefaults Is Nothing Then
                m_hshDefaults = New Hashtable
            End If

            Return m_hshDefaults
        End Get
    End Property

    Public ReadOnly Property IandRServiceID() As Integer
        Get
            Return m_iIandRServiceID
        End Get
    End Property

    Public Property AnonIandRAdded() As Integer
        Get
            Return m_iAnonIandRAdded
        End Get
        Set(ByVal Value As Integer)
            m_iAnonIandRAdded = Value
        End Set
    End Property

    Public ReadOnly Property AnonPersonID() As Integer Implements IApplication.AnonPersonID
        Get
            Return m_iAnonPersonID
        End Get
    End Property

    Public ReadOnly Property State() As Integer Implements IApplication.State
        Get
            Return m_iState
        End Get
    End Property

    Public ReadOnly Property IsReplica() As Boolean Implements IApplication.IsReplica
        Get
            Return m_bIsReplica
        End Get
    End Property

    Public ReadOnly Property User() As cDatabaseUser Implements GARVADOR.Core.IApplication.User
        Get
            Return m_oUser
        End Get
    End Property

    Public Property UserLevel() As Integer Implements IApplication.UserLevel
        Get
            Return m_nUserLevel
        End Get
        Set(value As Integer)
            m_nUserLevel = value
        End Set
    End Property

    Public ReadOnly Property DataClient() As CDataClientBase Implements IApplication.DataClient
        Get
            Return m_oDataclient
        End Get
    End Property

    Public ReadOnly Property DefaultFormSizes() As Hashtable
        Get
            ' Created on first access, like Defaults, so reads before GetSettings get an empty
            ' table rather than Nothing.
            If m_oDefaultFormSizes Is Nothing Then
                m_oDefaultFormSizes = New Hashtable
            End If

            Return m_oDefaultFormSizes
        End Get
    End Property

    Public ReadOnly Property MinFileServerVersion() As Decimal
        Get
            Return m_dMinFileServerVersion
        End Get
    End Property

    Public ReadOnly Property IsP2P() As Boolean Implements IApplication.IsP2P
        Get
            Return m_bIsP2P
        End Get
    End Property

    Public ReadOnly Property IsRemoteApp As Boolean
        Get
            Dim ret As Boolean = False
            ' A missing key yields Nothing and an unparsable value fails TryParse; both give
            ' False, while "true" in any letter case gives True.
            If Boolean.TryParse(ConfigurationManager.AppSettings("IsRemoteApp"), ret) = False Then ret = False

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Makes sure a readable per-user config exists in the ApplicationData folder under a folder
    ''' named for the product, then returns it. A zero-length file is deleted. A file whose XML
    ''' fails to parse is reported to the user and deleted. Any missing file is recreated from
    ''' DefaultSettings. Both GetSettings and SaveSettings read this property, so each access may
    ''' repair the file on disk.
    ''' </summary>
    Private ReadOnly Property UserConfigFile() As FileInfo
        Get
            Dim sLocalAppDataDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & Path.DirectorySeparatorChar & Application.ProductName
            If Directory.Exists(sLocalAppDataDirectory) = False Then Directory.CreateDirectory(sLocalAppDataDirectory)

            Dim sConfigFileFullPath As String = sLocalAppDataDirectory & Path.DirectorySeparatorChar & "config.xml"
            Dim configFileInfo As New FileInfo(sConfigFileFullPath)

            If configFileInfo.Exists Then
                If configFileInfo.Length = 0 Then
                    configFileInfo.Delete()
                Else
                    Dim dsTemp As New DataSet
                    Try
                        ' The read only validates the file; the DataSet is thrown away. Only
                        ' XmlException is handled here, so other read errors propagate to the
                        ' caller.
                        dsTemp.ReadXml(sConfigFileFullPath, XmlReadMode.ReadSchema)
                    Catch oEx As XmlException
                        Windows.Forms.MessageBox.Show("Your configuration file has been found to be corrupt or invalid." + Environment.NewLine + Environment.NewLine + "IMPORTANT: Once the application opens, verify that you are connected to the correct database.", "Configuration File Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

                        Try
                            configFileInfo.Delete()
                        Catch oEx2 As Exception
                            ' A file that parses badly but cannot be deleted stops startup with
                            ' the path in the message, because the default file could not be
                            ' written over it.
                            Throw New Exception("An error has occurred when attempting to delete a corrupted user configuration file.  The configuration file being deleted is: " & sConfigFileFullPath & ". Please contact a system administrator." & Environment.NewLine & "Additional information: " & oEx2.ToString)
                        End Try

                    Finally
                        dsTemp.Dispose()
                    End Try

                End If
                ' Refresh is needed so Exists reflects the deletion above and the default file is
                ' written below.
                configFileInfo.Refresh()
            End If

            If configFileInfo.Exists = False Then DefaultSettings.WriteXml(sConfigFileFullPath, XmlWriteMode.WriteSchema)

            ' A new FileInfo is returned so Exists and Length describe the file as it now is,
            ' including one just written.
            Return New FileInfo(sConfigFileFullPath)
        End Get
    End Property

    ''' <summary>
    ''' Loads once, from the first manifest resource in the entry assembly whose trimmed,
    ''' lower-cased name ends with "config.xml", reading its inline schema so keys and column types
    ''' come along. The result is cached; if no such resource exists the property returns Nothing
    ''' and searches again on the next call.
    ''' </summary>
    Private ReadOnly Property DefaultSettings() As DataSet
        Get
            If m_dsDefaultSettings Is Nothing Then
                ' GetEntryAssembly is the executable's assembly, so the defaults come from the
                ' running program rather than from the assembly that holds this class.
                Dim currentAssembly = Assembly.GetEntryAssembly

                Dim currentStream As Stream
                For Each resName As String In currentAssembly.GetManifestResourceNames
                    If resName.ToLower.Trim.EndsWith("config.xml") Then
                        currentStream = currentAssembly.GetManifestResourceStream(resName)

                        m_dsDefaultSettings = New DataSet
                        m_dsDefaultSettings.ReadXml(currentStream, XmlReadMode.ReadSchema)
                        ' The resource stream is closed as soon as the DataSet has read it; the
                        ' cached DataSet does not depend on the stream.
                        currentStream.Close()
                        currentStream.Dispose()

                        Exit For
                    End If
                Next
            End If

            Return m_dsDefaultSettings
        End Get
    End Property

    Private ReadOnly Property RemoteHelpExecutable As String
        Get
            ' Same per-user folder as UserConfigFile; the folder is created here but the
            ' executable itself is only placed by StartRemoteHelp.
            Dim sLocalAppDataDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & Path.DirectorySeparatorChar & Application.ProductName
            If Directory.Exists(sLocalAppDataDirectory) = False Then Directory.CreateDirectory(sLocalAppDataDirectory)

            Return sLocalAppDataDirectory & Path.DirectorySeparatorChar & "remote.exe"
        End Get
    End Property

    ''' <summary>
    ''' Reads settings, then connects, identifies the user and loads site values; returns True only
    ''' when both steps succeed, and never passes quiet, so login and connection dialogs may appear.
    ''' </summary>
    Public Function Init(Optional ByVal defaultForIandROnly As Boolean = False, Optional ByRef parentForm As Windows.Forms.Form = Nothing, Optional ByVal MinimumUserLevel As Integer = 0) As Boolean
        Dim bRet As Boolean = False

        Try
            If GetSettings() Then
                If SetupDataClient(parentForm, MinimumUserLevel, defaultForIandROnly) Then
                    bRet = True
                End If
            End If

        Catch oEx As System.InvalidOperationException
            'catches MDAC errors
            If oEx.Message.Contains("MDAC") Then
                ' An InvalidOperationException whose message mentions MDAC is shown to the user
                ' and Init returns False; every other exception leaves Init.
                Windows.Forms.MessageBox.Show(parentForm, oEx.Message + Environment.NewLine + Environment.NewLine + "You can download the latest version of MDAC from the ZenviNix website at http://www.vendor-downloads.example", Me.ApplicationTitle & " Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Stop)
            Else
                Throw oEx
            End If
        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Builds the effective configuration by merging the user's config file into an empty copy of
    ''' the embedded defaults, then copies the merged tables into the connection properties,
    ''' DefaultFormSizes and Defaults. Tables other than Connection, FormSizes and Defaults take
    ''' part in the merge but are not applied. Returns True on success; any failure is thrown rather
    ''' than returned.
    ''' </summary>
    Public Function GetSettings() As Boolean
        Dim bRet As Boolean = False
        Dim configDs As New DataSet

        Dim masterDs As New DataSet

        ' Both maps are rebuilt on each call because they are filled with Hashtable.Add, which
        ' throws on a key that is already present.
        m_hshDefaults = New Hashtable
        m_oDefaultFormSizes = New Hashtable

        Try
            ' Reading UserConfigFile may first repair or recreate the file, so this read always
            ' finds one.
            configDs.ReadXml(UserConfigFile.FullName)
            masterDs = Me.DefaultSettings.Copy()
            ' Copy brings the default schema and rows and Clear drops the rows, leaving empty
            ' tables that the merge below fills.
            masterDs.Clear()

            For Each table As DataTable In Me.DefaultSettings.Tables
                ' A table missing from the user file is taken whole from the defaults, rows
                ' included.
                If configDs.Tables.Contains(table.TableName) = False Then
                    masterDs.Tables.Remove(table.TableName)
                    masterDs.Tables.Add(table.Copy)
                Else
                    ' For keyed tables the user's rows win. Each default row is looked up by key
                    ' in the user table; the user's matching rows are copied, or the default row
                    ' when there are none. User rows whose keys have no default are then appended.
                    ' Example: default keys A, B and user keys B, C give A from defaults and B, C
                    ' from the user file.
                    If table.PrimaryKey.Length > 0 Then
                        For Each defRow As DataRow In table.Rows
                            Dim filter As String = ""
                            Dim rows() As DataRow
                            Dim column As DataColumn

                            For Each column In table.PrimaryKey
                                If filter.Length > 0 Then filter &= " AND "
                                ' One equality term per key column joined by AND; string keys are
                                ' passed through CDataClientBase.Quote and other types are
                                ' inserted as they are.
                                filter &= "[" & column.ColumnName & "] = " & IIf(column.DataType Is GetType(String), CDataClientBase.Quote(defRow(column.ColumnName)), defRow(column.ColumnName))
                            Next

                            ' Every matching user row is copied, so a key repeated in the user
                            ' file is carried over as many times.
                            rows = configDs.Tables(table.TableName).Select(filter)
                            If rows.Length = 0 Then
                                Dim defNewRow As DataRow = masterDs.Tables(table.TableName).NewRow
                                defNewRow.ItemArray = defRow.ItemArray
                                masterDs.Tables(table.TableName).Rows.Add(defNewRow)
                            Else
                                For Each _row As DataRow In rows
                                    Dim newRow As DataRow = masterDs.Tables(table.TableName).NewRow
                                    newRow.ItemArray = _row.ItemArray
                                    masterDs.Tables(table.TableName).Rows.Add(newRow)
                                Next
                            End If

                        Next

                        With configDs.Tables(table.TableName)
                            For Each oRow As DataRow In .Rows
                                Dim sFilter As String = ""
                                Dim column As DataColumn

                                ' This pass uses the user table's own key columns, read from the
                                ' schema stored in the user file.
                                For Each column In .PrimaryKey
                                    If sFilter.Length > 0 Then sFilter &= " AND "
                                    sFilter &= "[" & column.ColumnName & "] = " & IIf(column.DataType Is GetType(String), CDataClientBase.Quote(oRow(column.ColumnName)), oRow(column.ColumnName))
                                Next

                                ' The check runs against the merged table, so user rows copied in
                                ' the first pass are not added a second time.
                                If masterDs.Tables(table.TableName).Select(sFilter).Length = 0 Then
                                    Dim oNewRow As DataRow = masterDs.Tables(table.TableName).NewRow
                                    oNewRow.ItemArray = oRow.ItemArray
                                    masterDs.Tables(table.TableName).Rows.Add(oNewRow)
                                End If
                            Next
                        End With
                    ElseIf table.Rows.Count > 1 Then
                        'for the default file, copy row 1, if there are greater than 1 row, don't copy them
                        Throw New Exception("Default 'config.xml' file is not in expected format.  Table '" & table.TableName & "' does NOT have a primary key but has more than one row.")
                    ElseIf table.Rows.Count = 1 Then
                        ' A single-row table starts from the default values and takes each
                        ' non-null value the user file has in a column of the same name. Example:
                        ' default {UserID=1, ResizeControls=True, NewOpt=5} and user {UserID=7,
                        ' ResizeControls=null} give {7, True, 5}; columns found only in the user
                        ' file are dropped. An unkeyed default table with no rows gets no rows at
                        ' all.
                        Dim newRow As DataRow = masterDs.Tables(table.TableName).NewRow
                        newRow.ItemArray = table.Rows(0).ItemArray

                        'allows settings in the local machine to be carried over to newer versions of the config.xml file
                        If configDs.Tables(table.TableName).Rows.Count = 1 Then
                            Dim drSourceValues As DataRow = configDs.Tables(table.TableName).Rows(0)
                            For Each column As DataColumn In table.Columns
                                If drSourceValues.Table.Columns.Contains(column.ColumnName) AndAlso Not Convert.IsDBNull(drSourceValues.Item(column.ColumnName)) Then newRow.Item(column.ColumnName) = drSourceValues(column.ColumnName)

                            Next
                        End If

                        masterDs.Tables(table.TableName).Rows.Add(newRow)
                    End If
                End If
            Next

            configDs.Dispose()
            ' The merged copy becomes the working set applied to the properties below.
            configDs = masterDs.Copy

            For Each dt As DataTable In configDs.Tables
                Select Case dt.TableName
                    Case "Connection"
                        For Each dr As DataRow In dt.Rows
                            ' Only the row named "GARVADOR" is applied; any other connection row
                            ' is ignored.
                            Select Case dr("Name").ToString
                                Case "GARVADOR"
                                    ' Case-insensitive enum parse of the stored name; a name that
                                    ' matches no DatabaseType member throws ArgumentException.
                                    Me.ServerType = [Enum].Parse(GetType(DatabaseType), dr("ServerType").ToString, True)

                                    Select Case Me.ServerType
                                        Case DatabaseType.SQL
                                            Me.SQLServer = dr("Server")
                                            Me.SQLDb = dr("Database")
                                            ' Null user and password become Nothing; under Windows
                                            ' authentication they may stay unset.
                                            Me.SQLUser = If(IsDBNull(dr("User")), Nothing, CStr(dr("User")))
                                            Me.SQLPassword = If(IsDBNull(dr("Password")), Nothing, CStr(dr("Password")))

                                            If Not IsDBNull(dr("TrustedConnection")) Then
                                                ' Any letter case and surrounding spaces count, so "
                                                ' yes " turns on Windows authentication and any
                                                ' other text turns it off.
                                                Me.SQLWindowsAuth = (CType(dr("TrustedConnection"), String).Trim.ToUpper = "YES")
                                            Else
                                                Me.SQLWindowsAuth = False
                                            End If

                                        Case DatabaseType.Access
                                            ' Only the Access path is read for Access; the SQL
                                            ' fields keep whatever they held before.
                                            Me.AccessPath = dr("AccessPath")

                                    End Select

                            End Select
                        Next

                    Case "FormSizes"
                        For Each dr As DataRow In dt.Rows
                            ' Hashtable.Add throws when a form name appears twice; each row
                            ' becomes a Size of (Width, Height).
                            Me.DefaultFormSizes.Add(dr("Form"), New Drawing.Size(dr("Width"), dr("Height")))
                        Next

                    Case "Defaults"
                        For Each dr As DataRow In dt.Rows
                            For Each col As DataColumn In dt.Columns
                                ' Keys are column names, so this expects a single Defaults row; a
                                ' second row would repeat every key and Hashtable.Add would throw.
                                Me.Defaults.Add(col.ColumnName, dr(col.ColumnName))
                            Next
                        Next

                    Case Else
                        'do nothing

                End Select
            Next

            configDs = Nothing

            bRet = True

        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx
        End Try


        Return bRet
    End Function

    ''' <summary>
    ''' Rewrites the user config from scratch on an empty copy of the default schema, filled from
    ''' the current properties. Tables other than Connection, FormSizes and Defaults are written
    ''' empty. Rows or columns held only in the previous file are lost. Returns True on success and
    ''' throws on failure.
    ''' </summary>
    Public Function SaveSettings() As Boolean
        Dim bRet As Boolean = False


        Try
            Dim configDs = Me.DefaultSettings.Copy()
            configDs.Clear()

            For Each dt As DataTable In configDs.Tables
                Dim dr As DataRow

                Select Case dt.TableName
                    Case "Connection"
                        dr = dt.NewRow

                        dr("Name") = "GARVADOR"
                        ' The enum member's name is stored, which is the text GetSettings hands to
                        ' Enum.Parse, so the value round-trips.
                        dr("ServerType") = DatabaseType.GetName(GetType(DatabaseType), Me.ServerType)

                        ' Only the current server type's fields are filled; the other type's
                        ' columns are written as null.
                        Select Case Me.ServerType
                            Case DatabaseType.SQL
                                dr("Server") = Me.SQLServer
                                dr("Database") = Me.SQLDb
                                dr("User") = Me.SQLUser
                                dr("Password") = Me.SQLPassword
                                ' "Yes"/"No" matches the upper-cased "YES" test in GetSettings.
                                dr("TrustedConnection") = If(Me.SQLWindowsAuth, "Yes", "No")
                            Case DatabaseType.Access
                                dr("AccessPath") = Me.AccessPath

                        End Select

                        dt.Rows.Add(dr)

                    Case "FormSizes"
                        Dim formSizeEnumerator As IDictionaryEnumerator = Me.DefaultFormSizes.GetEnumerator()

                        Do While formSizeEnumerator.MoveNext
                            dr = dt.NewRow
                            dr("Form") = formSizeEnumerator.Key
                            dr("Width") = CType(formSizeEnumerator.Value, Drawing.Size).Width
                            dr("Height") = CType(formSizeEnumerator.Value, Drawing.Size).Height

                            dt.Rows.Add(dr)
                        Loop

                    Case "Defaults"
                        ' Each Defaults key must be a column of the default Defaults table, or
                        ' dr.Item throws ArgumentException; an empty map writes a fallback row
                        ' with UserID 1 and ResizeControls True.
                        If Defaults.Count > 0 Then
                            Dim enumerator As IDictionaryEnumerator = Defaults.GetEnumerator()
                            dr = dt.NewRow

                            Do While enumerator.MoveNext
                                dr.Item(enumerator.Key) = enumerator.Value
                            Loop

                            dt.Rows.Add(dr)
                        Else
                            dr = dt.NewRow
                            dr("UserID") = 1
                            dr("ResizeControls") = True
                            dt.Rows.Add(dr)
                        End If

                    Case Else
                        'do nothing

                End Select

            Next

            ' The UserConfigFile getter runs first and may recreate the default file, which this
            ' write then replaces; WriteSchema keeps the key and type information the merge in
            ' GetSettings relies on.
            configDs.WriteXml(UserConfigFile.FullName, XmlWriteMode.WriteSchema)

            configDs = Nothing

            bRet = True

        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Opens the data client for ServerType and reports whether a connection was obtained. Certain
    ''' failures fall back to the file-server path stored in the registry, then, unless quiet, to
    ''' the frmConnect dialog. After connecting it checks the user (skipped when quiet) and loads
    ''' site values with GetValues. It raises DataSourceInitialized with the outcome.
    ''' </summary>
    Public Function SetupDataClient(Optional ByRef parentForm As Windows.Forms.Form = Nothing, Optional ByVal minimumUserLevel As Integer = 0, Optional ByVal defaultForIandRonly As Boolean = False, Optional ByVal quiet As Boolean = False) As Boolean
        Dim bRet As Boolean = False

        Try
            If Me.ServerType = GARVADOR.Core.DatabaseType.SQL Then
                '2012-02-08 Removed ApplicationName=GARVADOR from SQL server connections
                m_oDataclient = New CDataClient(m_sSQLServer, m_sSQLDb, m_sSQLUser, m_sSQLPassword, IIf(m_bSQLWindowsAuth, "Yes", Nothing))

            ElseIf Me.ServerType = GARVADOR.Core.DatabaseType.Access Then
                m_oDataclient = New CAccessDataClient
                m_oDataclient.DataSource = m_sAccessPath

            End If

            ' When ServerType is neither SQL nor Access no client is built here, and a Nothing
            ' client raises a NullReferenceException that the handler below treats as a connection
            ' failure.
            bRet = Not m_oDataclient.GetConnection Is Nothing

        Catch oEx As Exception
            ' Three failures lead to the fallback: an OleDbException, a "Could not find file"
            ' error or a null-reference error; anything else is rethrown unchanged in meaning.
            If (TypeOf oEx Is Data.OleDb.OleDbException OrElse
                oEx.ToString.IndexOf("Could not find file") > 0 OrElse
                oEx.ToString.IndexOf("Object reference not set to an instance of an object") > 0) Then
                'was SqlClient.SqlException, but OleDbException too

                'Ask for attempt to connect to local file server database
                Try
                    ' The fallback path sits under HKCU\Software\VB and VBA Program
                    ' Settings\GARVADOR Client\FileServer, value "Path"; a missing key at any
                    ' level yields Nothing and a null-reference error caught below.
                    Dim regParent As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", False)
                    Dim regTemp As Microsoft.Win32.RegistryKey = regParent.OpenSubKey("VB and VBA Program Settings")

                    Dim regRoot As Microsoft.Win32.RegistryKey = regTemp.OpenSubKey("GARVADOR Client")

                    Dim regKey As Microsoft.Win32.RegistryKey = regRoot.OpenSubKey("FileServer")

                    m_oDataclient = New CAccessDataClient
                    m_oDataclient.DataSource = CType(regKey.GetValue("Path"), String)
                    bRet = Not m_oDataclient.GetConnection Is Nothing
                    ' AccessPath changes only when the registry path actually connected.
                    If bRet Then m_sAccessPath = CType(regKey.GetValue("Path"), String)

                Catch oEx2 As Exception
                    ' quiet suppresses both the message and the connection dialog, so a quiet
                    ' failure simply returns False.
                    If quiet = False Then
                        ' OleDb and null-reference failures, such as a missing registry key, go
                        ' straight to the dialog without a message box.
                        If Not TypeOf oEx2 Is Data.OleDb.OleDbException AndAlso oEx2.ToString.IndexOf("Object reference not set to an instance of an object") = -1 Then
                            Windows.Forms.MessageBox.Show(parentForm, "An unhandled exception has occurred when attempting to connect to the file server." & Environment.NewLine & "Please specify the connection information in the next dialog window." & Environment.NewLine & Environment.NewLine & "Exception Message: " & oEx2.Message, "Unhandled Connection Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                        End If

                        ' The dialog receives this object and the minimum file server version; an
                        ' OK result is treated as a working connection.
                        Using oConnect = New frmConnect(Me, m_dMinFileServerVersion)
                            If oConnect.ShowDialog(parentForm) = Windows.Forms.DialogResult.OK Then bRet = True
                        End Using
                    End If

                End Try

            Else
                'Bubbles up unhandled exceptions without eating the exception.
                Throw oEx

            End If
        End Try

        If bRet Then
            ' quiet skips only the user check, not GetValues; OrElse and AndAlso short-circuit, so
            ' a failed user check means GetValues never runs.
            bRet = (quiet OrElse CheckUser(True, parentForm, minimumUserLevel)) AndAlso GetValues(defaultForIandRonly)

            If bRet Then
                ' The saved schema is reset only after a full success, not after a connection that
                ' failed the user or value step.
                UpdateDb.ResetSavedSchema()
            End If
        End If

        RaiseEvent DataSourceInitialized(Me, bRet)

        Return bRet
    End Function

    ''' <summary>
    ''' Rebuilds the data client from the current connection fields with no fallback, dialog, user
    ''' check or value load, and raises no event; every failure propagates.
    ''' </summary>
    Public Function RefreshConnection() As Boolean
        Dim bRet As Boolean = False

        Try
            If Me.ServerType = GARVADOR.Core.DatabaseType.SQL Then
                '2012-02-08 Removed ApplicationName=GARVADOR from SQL server connections
                m_oDataclient = New CDataClient(m_sSQLServer, m_sSQLDb, m_sSQLUser, m_sSQLPassword, IIf(m_bSQLWindowsAuth, "Yes", Nothing))
            ElseIf Me.ServerType = GARVADOR.Core.DatabaseType.Access Then
                m_oDataclient = New CAccessDataClient
                m_oDataclient.DataSource = m_sAccessPath
            End If

            bRet = Not m_oDataclient.GetConnection Is Nothing
        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Identifies the current user from the database and reports whether access is allowed. A known
    ''' user is accepted with the stored level. An unknown user may get the login dialog when
    ''' showLoginIfUserUnknown is True. A MinimumUserLevel above 0 then rejects lower levels; for
    ''' example, minimum 3 against level 2 shows "Access Denied" and returns False.
    ''' </summary>
    Public Function CheckUser(Optional ByVal showLoginIfUserUnknown As Boolean = True, Optional ByRef parentForm As Windows.Forms.Form = Nothing, Optional ByVal MinimumUserLevel As Integer = 0) As Boolean
        Dim bRet As Boolean = False

        Try
            ' A fresh user object is made on every call, so an earlier login is not reused.
            m_oUser = New cDatabaseUser(Me.DataClient)

            ' Reset first so any failed or cancelled check leaves UserLevel at 0.
            m_nUserLevel = 0

            If m_oUser.GetUserName Then
                If m_oUser.LoadFromUserName Then
                    bRet = True
                    m_nUserLevel = m_oUser.UserLevel
                Else
                    If showLoginIfUserUnknown Then
                        Using oLogin = New frmLogin(Me, MinimumUserLevel)

                            oLogin.UserName = m_oUser.UserName

                            If oLogin.ShowDialog(parentForm) = Windows.Forms.DialogResult.OK Then
                                bRet = True

                                ' The level is read from m_oUser after the login dialog closes;
                                ' the dialog was given this cApp and the minimum level.
                                m_nUserLevel = m_oUser.UserLevel
                            End If
                        End Using

                    End If
                End If

                If bRet AndAlso MinimumUserLevel > 0 AndAlso Me.UserLevel < MinimumUserLevel Then
                    bRet = False

                    Windows.Forms.MessageBox.Show(parentForm, "You do not have a sufficient User Level in order to run ZenviNix Manager.", "Access Denied", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                End If

            Else
                ' Failing to read the local user name is treated as fatal rather than as an
                ' unknown user.
                Throw New Exception("Error getting local system user name.")
            End If

        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Loads the site values this object exposes, in order: I&amp;R service, replica flag,
    ''' anonymous person, state, the SiteID row and the P2P flag. Values go straight into the
    ''' fields, not through the setters, so the only database write is creating a missing anonymous
    ''' person. Returns True on success and throws on failure.
    ''' </summary>
    Public Function GetValues(ByVal defaultForIandROnly As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim dr As IDataReader = Nothing

        Try
            Dim sSql As String
            Dim oTemp As Object

            ' defaultForIandROnly adds the "info" name filter; both queries exclude
            ' StateServiceCode 1 and take the lowest ServiceID.
            If defaultForIandROnly Then
                sSql = "SELECT TOP 1 Services.ServiceID FROM Services WHERE (((Services.ISServiceCode) = " & GARVADOR.Core.Constants.ISServiceCodes.IandR & ") AND ((Services.StateServiceCode)<>1) AND Service like '%info%') ORDER BY Services.ServiceID ASC"
            Else
                sSql = "SELECT TOP 1 Services.ServiceID FROM Services WHERE (((Services.ISServiceCode) = " & GARVADOR.Core.Constants.ISServiceCodes.IandR & ") AND ((Services.StateServiceCode)<>1)) ORDER BY Services.ServiceID ASC"
            End If

            oTemp = m_oDataclient.ExecuteScalar(sSql)

            ' IsDBNull is tested first and OrElse short-circuits, so the "= Nothing" comparison is
            ' never evaluated on DBNull.
            If IsDBNull(oTemp) OrElse oTemp = Nothing Then
                ' When no service passes the stricter filter, the lowest ServiceID with the I&R
                ' code is used whatever its state code or name.
                sSql = "SELECT TOP 1 Services.ServiceID FROM Services WHERE (((Services.ISServiceCode) = " & GARVADOR.Core.Constants.ISServiceCodes.IandR & ")) ORDER BY Services.ServiceID ASC"

                m_iIandRServiceID = m_oDataclient.ExecuteScalar(sSql)
            Else
                m_iIandRServiceID = Integer.Parse(oTemp)
            End If

            m_bIsReplica = False

            ' Concatenating the Boolean gives the text "True", so the query reads "WHERE ID=True";
            ' any counted row marks the database as a replica.
            sSql = "SELECT COUNT(ID) FROM ZMaster WHERE ID=" & True
            oTemp = m_oDataclient.ExecuteScalar(sSql)

            If Not IsDBNull(oTemp) AndAlso oTemp <> Nothing AndAlso CInt(oTemp) > 0 Then m_bIsReplica = True

            ' The lowest PersonID named "Contact Anonymous" is used as the placeholder person.
            sSql = "SELECT Top 1 PersonID FROM People WHERE FirstName=" & CDataClientBase.Quote("Contact") & " AND LastName=" & CDataClientBase.Quote("Anonymous") & " ORDER BY PersonID ASC"
            oTemp = m_oDataclient.ExecuteScalar(sSql)

            If IsDBNull(oTemp) OrElse oTemp = Nothing Then
                ' The replica flag computed just above is passed to the new person, so replica
                ' detection must run before this lookup.
                Dim newPerson As New CPerson(m_oDataclient, m_bIsReplica)
                newPerson.ContactID = GARVADOR.Core.Constants.ContactTypes.IandR
                newPerson.UserID = 1
                newPerson.FirstName = "Contact"
                newPerson.LastName = "Anonymous"
                newPerson.Notes = "Do not delete this record."
                newPerson.Gender = GARVADOR.Core.Constants.Gender.Other
                newPerson.EthnicID = GARVADOR.Core.Constants.EthnicCodes.Other

                newPerson.Add()

                m_iAnonPersonID = newPerson.PersonID

            Else
                m_iAnonPersonID = Integer.Parse(oTemp)
            End If

            sSql = "SELECT Top 1 StateID FROM [Site Profile]"
            oTemp = m_oDataclient.ExecuteScalar(sSql)

            If IsDBNull(oTemp) OrElse oTemp = Nothing Then
                ' A null StateID gives 0, one of the "none chosen" values described on
                ' ApplicationState.
                m_iState = 0
            Else
                m_iState = Integer.Parse(oTemp)
            End If

            ' These three are cleared before reading so a missing SiteID row leaves them Nothing
            ' rather than stale; SiteID and the file server version keep their earlier values in
            ' that case.
            m_sInstallationDirectory = Nothing
            m_sFtpUsername = Nothing
            m_sFtpPassword = Nothing

            dr = m_oDataclient.ExecuteReader("Select Top 1 InstallationDirectory, FTPUser, FTPPass, SiteID, Version from SiteID")

            If dr.Read Then
                If Not IsDBNull(dr.Item("InstallationDirectory")) Then
                    m_sInstallationDirectory = Convert.ToString(dr.Item("InstallationDirectory"))
                End If

                If Not IsDBNull(dr.Item("FTPUser")) Then
                    m_sFtpUsername = Convert.ToString(dr.Item("FTPUser"))
                End If

                If Not IsDBNull(dr.Item("FTPPass")) Then
                    m_sFtpPassword = Convert.ToString(dr.Item("FTPPass"))
                End If

                If Not IsDBNull(dr.Item("SiteID")) Then m_nSiteID = Convert.ToInt32(dr.Item("SiteID"))

                If Not IsDBNull(dr.Item("Version")) Then
                    Dim sTemp = dr.Item("Version").ToString.Trim()
                    ' Version text is cut at the first space, so "4.5 build 12" becomes "4.5" and
                    ' then 4.5.
                    If sTemp.Contains(" ") = True Then sTemp = sTemp.Substring(0, sTemp.IndexOf(" "))

                    m_dFileServerVersion = Convert.ToDecimal(sTemp)
                End If

            End If

            ' The reader is closed and set to Nothing here so the Finally block closes it only
            ' when an exception skipped these lines.
            dr.Close()
            dr.Dispose()
            dr = Nothing

            ' Right converts SiteID to text and takes its last three characters, which are
            ' compared numerically: 123510 gives 510, so P2P, while 123499 and 42 do not.
            If Not IsDBNull(m_nSiteID) AndAlso m_nSiteID > 0 AndAlso Microsoft.VisualBasic.Right(m_nSiteID, 3) >= 500 Then
                m_bIsP2P = True
            End If

            bRet = True

        Catch oEx As Exception
            'Bubbles up unhandled exceptions without eating the exception.
            Throw oEx

        Finally
            If Not dr Is Nothing Then
                dr.Close()
                dr.Dispose()
                dr = Nothing
            End If
        End Try

        Return bRet
    End Function
    ''' <summary>
    ''' Delegate that lets StartRemoteHelp run through BeginInvoke with its owner and confirmation
    ''' flag.
    ''' </summary>
    Private Delegate Sub StartRemoteHelpDelegate(ByRef owner As Windows.Forms.Form, ByVal showConfirmDialog As Boolean)
    ''' <summary>
    ''' With an owner the call is queued to the owner's UI thread without waiting; without one the
    ''' delegate runs on a thread-pool thread, so message boxes then have no owner window.
    ''' </summary>
    Public Sub StartRemoteHelpAsync(ByRef owner As Windows.Forms.Form, ByVal showConfirmDialog As Boolean)
        Dim d As New StartRemoteHelpDelegate(AddressOf StartRemoteHelp)

        If owner IsNot Nothing Then
            owner.BeginInvoke(d, owner, showConfirmDialog)
        Else
            d.BeginInvoke(owner, showConfirmDialog, Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Launches the remote help program after an optional Yes/No confirmation. It needs the
    ''' RemoteHelpGuid app setting and asks the version service at VersionCheckUrl for the published
    ''' file. The local copy is downloaded again when missing or when its SHA-512 differs, then
    ''' started. Every error is shown in a message box and none is thrown.
    ''' </summary>
    Public Sub StartRemoteHelp(ByRef owner As Windows.Forms.Form, ByVal showConfirmDialog As Boolean)
        Try
            If showConfirmDialog = False OrElse
                Windows.Forms.MessageBox.Show(owner, String.Format("You must be in contact with customer support at (555) 555-0100 before you can receive assistance.{0}{0}Do you want to continue?", Environment.NewLine), "Request Remote Assistance", Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then

                Dim guid = ConfigurationManager.AppSettings("RemoteHelpGuid")

                ' A missing or empty RemoteHelpGuid stops here; the catch below turns it into a
                ' message box.
                If guid = Nothing Then Throw New Exception("The application GUID is not set for the Remote Help application.  Please contact a system administrator.")

                Dim v = New fenvibex.VersionCheck.Core.CheckVersion(ConfigurationManager.AppSettings("VersionCheckUrl"))
                v.DownloadAutomatically = False
                v.CloseDownloadFormAutomatically = True

                ' The installed version is given as "0.0"; when NewVersion comes back Nothing,
                ' nothing is downloaded or started.
                v.Check(guid, "0.0", False)

                If v.NewVersion IsNot Nothing Then
                    ' A missing file, or one whose SHA-512 differs from the value published with
                    ' the new version, triggers a download.
                    If IO.File.Exists(Me.RemoteHelpExecutable) = False OrElse fenvibex.DataTools.CSecurity.FileHashSHA512(Me.RemoteHelpExecutable) <> v.NewVersion.FileSHA512 Then
                        If v.DownloadCurrent(owner) Then
                            ' The old file is deleted first because File.Move throws when the
                            ' destination already exists.
                            If IO.File.Exists(Me.RemoteHelpExecutable) Then IO.File.Delete(Me.RemoteHelpExecutable)

                            IO.File.Move(v.SetupFile, Me.RemoteHelpExecutable)
                        Else
                            ' After a failed download, any existing local copy is still started
                            ' below.
                            Windows.Forms.MessageBox.Show(owner, "Unable to download the remote help executable file.  Please contact a system administrator or try downloading from www.vendor-downloads.example.", "Error Downloading Remote Help File", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        End If
                    End If

                    If IO.File.Exists(Me.RemoteHelpExecutable) Then
                        Dim psi As New ProcessStartInfo(Me.RemoteHelpExecutable)
                        ' ErrorDialog makes a failed start show the system error dialog, parented
                        ' to the owner when one is given.
                        psi.ErrorDialog = True
                        If owner IsNot Nothing Then psi.ErrorDialogParentHandle = owner.Handle

                        Process.Start(psi)
                    End If
                End If
            End If
        Catch oEx As Exception
            Windows.Forms.MessageBox.Show(owner, "An error occurred while trying to start a remote help session." & Environment.NewLine & Environment.NewLine & "Error Message: " & oEx.Message, "Error Starting Remote Help", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Delegate the caller supplies to set a control's text, for the case where the spell check
    ''' runs on its own thread.
    ''' </summary>
    Delegate Sub SpellCheckSetTextDelegate(ByVal sender As Windows.Forms.Control, ByVal NewText As String)
    ''' <summary>
    ''' Starts spellcheck on a specified Windows form control, running in it's own thread.
    ''' </summary>
    ''' <param name="ctrl">The <see cref="System.Windows.Forms.Control">control</see> on which to spell check.</param>
    ''' <param name="SetTextDelegate">A <see cref="SpellCheckSetTextDelegate">delegate</see> that sets the text of the <see cref="System.Windows.Forms.Control">control</see>.  See MSDN for a <see href="http://msdn.microsoft.com/en-us/library/ms171728(v=vs.100).aspx">discussion</see> of this method.</param>
    ''' <remarks>Because this is an asynchronous method, it will NOT block the calling thread</remarks>
    Public Sub SpellCheck(ByVal ctrl As Windows.Forms.Control, Optional ByVal SetTextDelegate As SpellCheckSetTextDelegate = Nothing)
        SpellCheck(New Windows.Forms.Control() {ctrl}, SetTextDelegate)
    End Sub
    ''' <summary>
    ''' Starts spellcheck on an array of Windows form control, running in it's own thread.
    ''' </summary>
    ''' <param name="ctrl">The array of <see cref="System.Windows.Forms.Control">controls</see> on which to spell check.</param>
    ''' <param name="SetTextDelegate">A <see cref="SpellCheckSetTextDelegate">delegate</see> that sets the text of the <see cref="System.Windows.Forms.Control">control</see>.  See MSDN for a <see href="http://msdn.microsoft.com/en-us/library/ms171728(v=vs.100).aspx">discussion</see> of this method.</param>
    ''' <remarks>Because this is an asynchronous method, it will NOT block the calling thread</remarks>
    Public Sub SpellCheck(ByVal ctrl() As Windows.Forms.Control, Optional ByVal SetTextDelegate As SpellCheckSetTextDelegate = Nothing)
        ' The controls and delegate travel as one object array, the single parameter a
        ' parameterized thread start accepts.
        Dim tParameters() As Object = New Object() {ctrl, SetTextDelegate}

        ' Without a delegate the check runs on the calling thread, so this overload blocks in that
        ' case despite the remarks.
        If SetTextDelegate Is Nothing Then
            'synchronous spellcheck
            SpellCheck_thread(tParameters)
        Else
            Dim tSpellCheck As Thread
            'asynchronous spellcheck
            tSpellCheck = New Thread(AddressOf SpellCheck_thread)
            ' STA is required because the worker uses the clipboard and COM automation, which need
            ' a single-threaded apartment.
            tSpellCheck.SetApartmentState(ApartmentState.STA)
            tSpellCheck.Name = "SpellCheckThread"
            tSpellCheck.Priority = ThreadPriority.AboveNormal
            tSpellCheck.Start(tParameters)
        End If
    End Sub

    ''' <summary>
    ''' Worker that checks each non-null Control in turn and shows one completion or failure message
    ''' at the end. Any exception, even one from a single control, stops the loop and produces the
    ''' "Unable to initialize" message. The Control array unpacks as Object() through array
    ''' covariance.
    ''' </summary>
    Private Sub SpellCheck_thread(ByVal parms As Object)
        Dim ctrl() As Object = DirectCast(DirectCast(parms, Object())(0), Object())
        Dim SetTextDelegate As SpellCheckSetTextDelegate = DirectCast(DirectCast(parms, Object())(1), SpellCheckSetTextDelegate)
        Dim bSuccess As Boolean
        bSuccess = False

        Try
            For Each tempCtrl As Object In ctrl
                If tempCtrl IsNot Nothing AndAlso TypeOf tempCtrl Is Windows.Forms.Control Then
                    Dim tSpellCheckedText As String

                    ' The late-bound call on an Object-typed control still resolves to the String
                    ' overload of SpellCheck.
                    tSpellCheckedText = Me.SpellCheck(tempCtrl.Text)

                    If SetTextDelegate IsNot Nothing Then
                        SetTextDelegate(tempCtrl, tSpellCheckedText)
                    Else
                        ' Text is set directly only in the synchronous case, because SpellCheck
                        ' starts a thread only when a delegate is given.
                        tempCtrl.Text = tSpellCheckedText
                    End If
                End If
            Next

            bSuccess = True
        Catch ex As Exception
            bSuccess = False
        End Try

        If bSuccess Then
            Windows.Forms.MessageBox.Show("The spelling check is complete.", "Spell Checker", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        Else
            Windows.Forms.MessageBox.Show("Unable to initialize spell checker.", "Initialization Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Spell checks every cell of a String column in order and selects each cell while it is
    ''' checked. A value changes only when the trimmed result differs from the trimmed original, and
    ''' cells holding no string are left alone. Any error shows the initialization warning. A column
    ''' of another type throws InvalidCastException before any work.
    ''' </summary>
    Public Sub SpellCheck(ByRef column As Windows.Forms.DataGridViewColumn)
        If column.ValueType Is GetType(String) Then
            ' The wait cursor is restored in Finally, so it clears after errors too.
            Windows.Forms.Application.UseWaitCursor = True

            Try
                For Each row As Windows.Forms.DataGridViewRow In column.DataGridView.Rows
                    row.Cells(column.Index).Selected = True

                    Dim sText As String, sNewText As String

                    sText = TryCast(row.Cells(column.Index).Value, String)

                    sNewText = Me.SpellCheck(sText)

                    If sText IsNot Nothing AndAlso sNewText IsNot Nothing AndAlso Not sNewText.Trim.Equals(sText.Trim) Then
                        row.Cells(column.Index).Value = sNewText
                    End If

                    row.Cells(column.Index).Selected = False
                Next

                Windows.Forms.MessageBox.Show("The spelling check is complete.", "Spell Checker", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)

            Catch oEx As Exception
                Windows.Forms.MessageBox.Show("Unable to initialize spell checker.", "Initialization Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
            Finally
                Windows.Forms.Application.UseWaitCursor = False
            End Try
        Else
            Throw New InvalidCastException("The column specified for spell checking must be one with a ValueType of String.")
        End If
    End Sub

    ''' <summary>
    ''' Returns the spell-checked form of the text, or the input unchanged when it is empty or
    ''' Nothing. The text goes through the clipboard into a hidden new document, the interactive
    ''' spelling dialog runs on it, and the result is copied back. This replaces whatever the
    ''' clipboard held. Errors are kept, cleanup runs, and then they are rethrown except
    ''' ThreadAbortException.
    ''' </summary>
    Public Function SpellCheck(ByVal _sText As String) As String
        Dim wProc As Object, wProcDoc As Object
        Dim sRet As String = _sText
        Dim oEx As Exception = Nothing

        Try
            ' VB compares Nothing as equal to "", so the first test already excludes Nothing; no
            ' automation object is created for empty input.
            If _sText <> "" And Not _sText Is Nothing Then
                ' Late-bound COM automation through the "Word.Application" ProgID, so every member
                ' used below is resolved at run time.
                wProc = CreateObject("Word.Application")

                ' The window is moved out of view and hidden so only the spelling dialog shows to
                ' the user.
                wProc.WindowState = 2
                wProc.Top = -3000

                wProcDoc = wProc.Documents.Add()
                wProc.Visible = False

                ' copy=False keeps the data only while this process runs; the call retries 3
                ' times, 500 ms apart, when the clipboard is busy.
                Clipboard.SetDataObject(_sText, False, 3, 500)

                With wProcDoc
                    .Content.Paste()
                    .Activate()

                    ' Pending messages are pumped so the paste and activation finish before the
                    ' spelling dialog opens.
                    Windows.Forms.Application.DoEvents()

                    .CheckSpelling()
                    .Content.Copy()
                End With

                Dim iData As Windows.Forms.IDataObject

                iData = Clipboard.GetDataObject
                ' When the clipboard has no text afterwards, the original text is returned.
                If iData.GetDataPresent(DataFormats.Text) Then
                    sRet = CType(iData.GetData(DataFormats.Text), String)
                End If

            End If

        Catch ex As Exception
            oEx = ex
        Finally
            ' Saved is set and Close is called with SaveChanges 0 so no save prompt appears; close
            ' errors are ignored so cleanup carries on.
            If Not wProcDoc Is Nothing Then
                Try
                    wProcDoc.Saved = True
                    wProcDoc.Close(SaveChanges:=0) 'closes without saving changes to file
                Catch
                End Try

                ' COM references are released explicitly and a collection is forced afterwards so
                ' no runtime wrapper keeps the automation process alive.
                If Runtime.InteropServices.Marshal.IsComObject(wProcDoc) Then Runtime.InteropServices.Marshal.ReleaseComObject(wProcDoc)
                wProcDoc = Nothing
            End If

            If Not wProc Is Nothing Then
                Try
                    wProc.Quit()
                Catch
                End Try

                If Runtime.InteropServices.Marshal.IsComObject(wProc) Then Runtime.InteropServices.Marshal.ReleaseComObject(wProc)
                wProc = Nothing
            End If
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try


        ' A ThreadAbortException is swallowed, so an aborted worker thread ends with sRet still
        ' holding the input text.
        If oEx IsNot Nothing AndAlso (TypeOf oEx Is Threading.ThreadAbortException) = False Then
            Throw oEx
        End If

        Return sRet
    End Function

    'Version check

    Public Event CheckVersionComplete(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, ByVal setupStarted As Boolean, ByVal downloadSuccessful As Boolean)
    ''' <summary>
    ''' Starts an asynchronous check with automatic download and automatic form closing for the
    ''' fixed platform; the result arrives later through CheckVersionComplete.
    ''' </summary>
    Public Sub CheckVersion(ByVal versionCheckUrl As String)
        Dim v As New fenvibex.VersionCheck.Core.CheckVersion(versionCheckUrl, fenvibex.VersionCheck.Core.Platform.ApportionWindows) With {.CloseDownloadFormAutomatically = True, .DownloadAutomatically = True}
        AddHandler v.CheckVersionComplete, AddressOf checkVersionCompleteHandler

        v.CheckAsync()
    End Sub
    ''' <summary>
    ''' Relays the checker's completion as this class's own event, so listeners need only a
    ''' reference to cApp.
    ''' </summary>
    Private Sub checkVersionCompleteHandler(ByVal sender As fenvibex.VersionCheck.Core.CheckVersion, ByVal setupStarted As Boolean, ByVal downloadSuccessful As Boolean)
        RaiseEvent CheckVersionComplete(sender, setupStarted, downloadSuccessful)
    End Sub

    ''' <summary>
    ''' Result of the synchronous CheckVersion overload: the setup file path, the published version
    ''' info and whether the installed version is current.
    ''' </summary>
    Structure NewVersion
        Dim SetupFile As String
        Dim CurrentVersion As fenvibex.VersionCheck.Core.VersionInfo
        Dim IsCurrent As Boolean
    End Structure
    ''' <summary>
    ''' Synchronous check for any app GUID, version and platform; automatic download is not turned
    ''' on here, and the relay handler is attached so completion events still reach
    ''' CheckVersionComplete.
    ''' </summary>
    Public Function CheckVersion(ByVal versionCheckUrl As String, ByVal appGuid As String, ByVal version As String, ByVal platform As Platform) As NewVersion
        Dim v As New fenvibex.VersionCheck.Core.CheckVersion(versionCheckUrl, platform)
        v.CloseDownloadFormAutomatically = True
        AddHandler v.CheckVersionComplete, AddressOf checkVersionCompleteHandler

        v.Check(appGuid, version, False)

        Dim r As New NewVersion
        r.CurrentVersion = v.NewVersion
        r.SetupFile = v.SetupFile
        r.IsCurrent = v.IsCurrent

        Return r
    End Function

End Class
