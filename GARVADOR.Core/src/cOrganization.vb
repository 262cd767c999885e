' Holds one row of the Organizations table in memory, with its links to keywords, people and
' mailing lists, and reads and writes them through the data client passed to the constructor. Each
' property setter that receives a new value records the column name and value in m_UpdateHash and
' raises its Changed event. Load fills the fields through those setters, then empties the hash and
' stores ToString's hash code as a baseline. Update writes only the hashed columns, and can first
' reload the row into a second instance to detect edits made elsewhere. Add inserts all fields,
' and both Add and Update then rewrite the junction tables from the DataSets that the Keywords,
' People and MailingLists properties fetch on first read.
Imports System.Text
Imports System.Collections.Generic
Imports fenvibex.DataTools

''' <summary>
''' Each IDatabaseObject member maps onto one routine here. IsNew decides whether Update is allowed
''' and which filter the Get routines use.
''' </summary>
Public Class cOrganization
    Implements fenvibex.DataTools.IDatabaseObject

    ''' <summary>
    ''' Hash of ToString taken just after a successful Load, Add or Update, and reset to zero by
    ''' Clear. Update compares a fresh reload's GetHashCode against it. Because both sides come from
    ''' ToString, any field that ToString leaves out can change in the database without being
    ''' noticed.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' Key of the loaded or inserted row. Only Load, Add and Clear assign it, and there is no
    ''' public setter. Zero means no row, and the junction updates and ReLoad then do nothing.
    ''' </summary>
    Private m_iOrganizationID As Integer = 0
    Public ReadOnly Property OrganizationID As Integer
        Get
            Return m_iOrganizationID
        End Get
    End Property
    Private m_iParentID As Integer = 0
    Public Property ParentID As Integer
        Get
            Return m_iParentID
        End Get
        Set(value As Integer)
            ' Same pattern for every writable property: a value equal to the current one is
            ' ignored, so it neither marks the record changed nor raises an event. For example,
            ' setting ParentID from 0 to 5 and then to 7 leaves a single hash entry, ParentID = 7,
            ' and raises the event twice.
            If m_iParentID <> value Then
                m_iParentID = value
                ' Hashtable.Add throws on a key that is already present, so a second change to the
                ' same property overwrites the existing entry instead. The key text is the column
                ' name that Update writes verbatim into the SET clause.
                If m_UpdateHash.ContainsKey("ParentID") Then
                    m_UpdateHash("ParentID") = m_iParentID
                Else
                    m_UpdateHash.Add("ParentID", m_iParentID)
                End If
                ' Raised after both the field and the hash are updated, so handlers already see
                ' the new value and HasChanges is True. It also fires during Load, because Load
                ' assigns through these setters.
                RaiseEvent ParentIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sOrgName As String = ""
    Public Property OrgName As String
        Get
            Return m_sOrgName
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so assigning Nothing to a field
            ' that holds "" is not recorded as a change and the field keeps "".
            If m_sOrgName <> value Then
                m_sOrgName = value
                If m_UpdateHash.ContainsKey("OrgName") Then
                    m_UpdateHash("OrgName") = m_sOrgName
                Else
                    m_UpdateHash.Add("OrgName", m_sOrgName)
                End If
                RaiseEvent OrgNameChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_iOrgTypeID As Integer = 0
    Public Property OrgTypeID As Integer
        Get
            Return m_iOrgTypeID
        End Get
        Set(value As Integer)
            ' The hash stores a boxed Integer, which Update's numeric branch writes unquoted into
            ' the SET clause.
            If m_iOrgTypeID <> value Then
                m_iOrgTypeID = value
                If m_UpdateHash.ContainsKey("OrgTypeID") Then
                    m_UpdateHash("OrgTypeID") = m_iOrgTypeID
                Else
                    m_UpdateHash.Add("OrgTypeID", m_iOrgTypeID)
                End If
                RaiseEvent OrgTypeIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_iCommFormatID As Integer = 0
    Public Property CommFormatID As Integer
        Get
            Return m_iCommFormatID
        End Get
        Set(value As Integer)
            If m_iCommFormatID <> value Then
                m_iCommFormatID = value
                If m_UpdateHash.ContainsKey("CommFormatID") Then
                    m_UpdateHash("CommFormatID") = m_iCommFormatID
                Else
                    m_UpdateHash.Add("CommFormatID", m_iCommFormatID)
                End If
                RaiseEvent CommFormatIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sPOC As String = ""
    Public Property POC As String
        Get
            Return m_sPOC
        End Get
        Set(value As String)
            If m_sPOC <> value Then
                m_sPOC = value
                If m_UpdateHash.ContainsKey("POC") Then
                    m_UpdateHash("POC") = m_sPOC
                Else
                    m_UpdateHash.Add("POC", m_sPOC)
                End If
                RaiseEvent POCChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sAddress As String = ""
    Public Property Address As String
        Get
            Return m_sAddress
        End Get
        Set(value As String)
            If m_sAddress <> value Then
                m_sAddress = value
                If m_UpdateHash.ContainsKey("Address") Then
                    m_UpdateHash("Address") = m_sAddress
                Else
                    m_UpdateHash.Add("Address", m_sAddress)
                End If
                RaiseEvent AddressChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sAddress2 As String = ""
    Public Property Address2 As String
        Get
            Return m_sAddress2
        End Get
        Set(value As String)
            If m_sAddress2 <> value Then
                m_sAddress2 = value
                If m_UpdateHash.ContainsKey("Address2") Then
                    m_UpdateHash("Address2") = m_sAddress2
                Else
                    m_UpdateHash.Add("Address2", m_sAddress2)
                End If
                RaiseEvent Address2Changed(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sCity As String = ""
    Public Property City As String
        Get
            Return m_sCity
        End Get
        Set(value As String)
            If m_sCity <> value Then
                m_sCity = value
                If m_UpdateHash.ContainsKey("City") Then
                    m_UpdateHash("City") = m_sCity
                Else
                    m_UpdateHash.Add("City", m_sCity)
                End If
                RaiseEvent CityChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_iStateID As Integer = 0
    Public Property StateID As Integer
        Get
            Return m_iStateID
        End Get
        Set(value As Integer)
            If m_iStateID <> value Then
                m_iStateID = value
                If m_UpdateHash.ContainsKey("StateID") Then
                    m_UpdateHash("StateID") = m_iStateID
                Else
                    m_UpdateHash.Add("StateID", m_iStateID)
                End If
                RaiseEvent StateIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sZipCode As String = ""
    Public Property ZipCode As String
        Get
            Return m_sZipCode
        End Get
        Set(value As String)
            If m_sZipCode <> value Then
                m_sZipCode = value
                If m_UpdateHash.ContainsKey("ZipCode") Then
                    m_UpdateHash("ZipCode") = m_sZipCode
                Else
                    m_UpdateHash.Add("ZipCode", m_sZipCode)
                End If
                RaiseEvent ZipCodeChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sZip9 As String = ""
    Public Property Zip9 As String
        Get
            Return m_sZip9
        End Get
        Set(value As String)
            If m_sZip9 <> value Then
                m_sZip9 = value
                If m_UpdateHash.ContainsKey("Zip9") Then
                    m_UpdateHash("Zip9") = m_sZip9
                Else
                    m_UpdateHash.Add("Zip9", m_sZip9)
                End If
                RaiseEvent Zip9Changed(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sPhone As String = ""
    Public Property Phone As String
        Get
            Return m_sPhone
        End Get
        Set(value As String)
            ' The value is kept exactly as the caller gives it and is written that way by Update
            ' or Add. Only after that save does TakePhonesAsLoaded reduce it in memory to the form
            ' Load produces.
            If m_sPhone <> value Then
                m_sPhone = value
                If m_UpdateHash.ContainsKey("Phone") Then
                    m_UpdateHash("Phone") = m_sPhone
                Else
                    m_UpdateHash.Add("Phone", m_sPhone)
                End If
                RaiseEvent PhoneChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sExtension As String = ""
    Public Property Extension As String
        Get
            Return m_sExtension
        End Get
        Set(value As String)
            If m_sExtension <> value Then
                m_sExtension = value
                If m_UpdateHash.ContainsKey("Extension") Then
                    m_UpdateHash("Extension") = m_sExtension
                Else
                    m_UpdateHash.Add("Extension", m_sExtension)
                End If
                RaiseEvent ExtensionChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sEmail As String = ""
    Public Property Email As String
        Get
            Return m_sEmail
        End Get
        Set(value As String)
            If m_sEmail <> value Then
                m_sEmail = value
                If m_UpdateHash.ContainsKey("Email") Then
                    m_UpdateHash("Email") = m_sEmail
                Else
                    m_UpdateHash.Add("Email", m_sEmail)
                End If
                RaiseEvent EmailChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sFax As String = ""
    Public Property Fax As String
        Get
            Return m_sFax
        End Get
        Set(value As String)
            If m_sFax <> value Then
                m_sFax = value
                If m_UpdateHash.ContainsKey("Fax") Then
                    m_UpdateHash("Fax") = m_sFax
                Else
                    m_UpdateHash.Add("Fax", m_sFax)
                End If
                RaiseEvent FaxChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sTTY As String = ""
    Public Property TTY As String
        Get
            Return m_sTTY
        End Get
        Set(value As String)
            If m_sTTY <> value Then
                m_sTTY = value
                If m_UpdateHash.ContainsKey("TTY") Then
                    m_UpdateHash("TTY") = m_sTTY
                Else
                    m_UpdateHash.Add("TTY", m_sTTY)
                End If
                RaiseEvent TTYChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sNotes As String = ""
    Public Property Notes As String
        Get
            Return m_sNotes
        End Get
        Set(value As String)
            ' Setting Notes, or any string property, to "" is recorded as a change, and Update
            ' writes that column as null rather than an empty string.
            If m_sNotes <> value Then
                m_sNotes = value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sHours As String = ""
    Public Property Hours As String
        Get
            Return m_sHours
        End Get
        Set(value As String)
            If m_sHours <> value Then
                m_sHours = value
                If m_UpdateHash.ContainsKey("Hours") Then
                    m_UpdateHash("Hours") = m_sHours
                Else
                    m_UpdateHash.Add("Hours", m_sHours)
                End If
                RaiseEvent HoursChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sComments As String = ""
    Public Property Comments As String
        Get
            Return m_sComments
        End Get
        Set(value As String)
            If m_sComments <> value Then
                m_sComments = value
                If m_UpdateHash.ContainsKey("Comments") Then
                    m_UpdateHash("Comments") = m_sComments
                Else
                    m_UpdateHash.Add("Comments", m_sComments)
                End If
                RaiseEvent CommentsChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_iFNCODE As Integer = 0
    Public Property FNCODE As Integer
        Get
            Return m_iFNCODE
        End Get
        Set(value As Integer)
            If m_iFNCODE <> value Then
                m_iFNCODE = value
                If m_UpdateHash.ContainsKey("FNCODE") Then
                    m_UpdateHash("FNCODE") = m_iFNCODE
                Else
                    m_UpdateHash.Add("FNCODE", m_iFNCODE)
                End If
                RaiseEvent FNCODEChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_iSiteID As Integer = 0
    Public Property SiteID As Integer
        Get
            Return m_iSiteID
        End Get
        Set(value As Integer)
            If m_iSiteID <> value Then
                m_iSiteID = value
                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sacronym As String = ""
    Public Property acronym As String
        Get
            Return m_sacronym
        End Get
        Set(value As String)
            ' The lower-case name is used unchanged as the hash key, so the same spelling goes
            ' into the UPDATE column list.
            If m_sacronym <> value Then
                m_sacronym = value
                If m_UpdateHash.ContainsKey("acronym") Then
                    m_UpdateHash("acronym") = m_sacronym
                Else
                    m_UpdateHash.Add("acronym", m_sacronym)
                End If
                RaiseEvent acronymChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sHRANumber As String = ""
    Public Property HRANumber As String
        Get
            Return m_sHRANumber
        End Get
        Set(value As String)
            If m_sHRANumber <> value Then
                m_sHRANumber = value
                If m_UpdateHash.ContainsKey("HRANumber") Then
                    m_UpdateHash("HRANumber") = m_sHRANumber
                Else
                    m_UpdateHash.Add("HRANumber", m_sHRANumber)
                End If
                RaiseEvent HRANumberChanged(Me, New EventArgs())
            End If
        End Set
    End Property
    Private m_sWebSite As String = ""
    Public Property WebSite As String
        Get
            Return m_sWebSite
        End Get
        Set(value As String)
            If m_sWebSite <> value Then
                m_sWebSite = value
                If m_UpdateHash.ContainsKey("WebSite") Then
                    m_UpdateHash("WebSite") = m_sWebSite
                Else
                    m_UpdateHash.Add("WebSite", m_sWebSite)
                End If
                RaiseEvent WebSiteChanged(Me, New EventArgs())
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passed on to the comparison instance that Update creates, and used to choose the rNew value
    ''' when UpdatePeople inserts junction rows.
    ''' </summary>
    Private m_bIsReplica As Boolean = False
    ''' <summary>
    ''' Shared by reference with the comparison instance in Update. Only the Get routines check it
    ''' for Nothing; every other method uses it directly.
    ''' </summary>
    Private m_oDataClient As fenvibex.DataTools.CDataClientBase
    ''' <summary>
    ''' Column name to pending value for the next Update. It is created in the constructor, which
    ''' must therefore run before any setter. Load, Add, Update and Clear empty it, and Hashtable
    ''' enumeration order decides the column order in the generated UPDATE.
    ''' </summary>
    Private m_UpdateHash As Hashtable

    Public Event ParentIDChanged As EventHandler
    Public Event OrgNameChanged As EventHandler
    Public Event OrgTypeIDChanged As EventHandler
    Public Event CommFormatIDChanged As EventHandler
    Public Event POCChanged As EventHandler
    Public Event AddressChanged As EventHandler
    Public Event Address2Changed As EventHandler
    Public Event CityChanged As EventHandler
    Public Event StateIDChanged As EventHandler
    Public Event ZipCodeChanged As EventHandler
    Public Event Zip9Changed As EventHandler
    Public Event PhoneChanged As EventHandler
    Public Event ExtensionChanged As EventHandler
    Public Event EmailChanged As EventHandler
    Public Event FaxChanged As EventHandler
    Public Event TTYChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event HoursChanged As EventHandler
    Public Event CommentsChanged As EventHandler
    Public Event FNCODEChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event acronymChanged As EventHandler
    Public Event HRANumberChanged As EventHandler
    Public Event WebSiteChanged As EventHandler
    ''' <summary>
    ''' These three events are raised each time the matching Get routine refetches its DataSet,
    ''' including after every Add or Update that rewrites the links.
    ''' </summary>
    Public Event KeywordsChanged As EventHandler
    Public Event PeopleChanged As EventHandler
    Public Event MailingListsChanged As EventHandler

    ''' <summary>
    ''' True after construction, Clear or Delete, and False after a successful Load, Add or Update.
    ''' Update refuses to run while it is True.
    ''' </summary>
    Private m_bIsNew As Boolean = True

    Public ReadOnly Property UniqueIdentifier As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
        Get
            Return OrganizationID
        End Get
    End Property

    ''' <summary>
    ''' The key is copied before Clear because Clear sets it to zero. If the row no longer exists,
    ''' Load returns False and the instance is left cleared with IsNew True.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If OrganizationID <> 0 Then
            Dim iOrganizationID As Integer = OrganizationID
            Me.Clear()
            Me.Load(iOrganizationID)
        End If
    End Sub

    ''' <summary>
    ''' Declared Shadows rather than Overrides, so a call through an Object reference still reaches
    ''' Object.GetHashCode. Through this class or IDatabaseObject it returns the hash of ToString,
    ''' so two instances holding the same field text give the same number, which the check in Update
    ''' depends on.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString().GetHashCode()
    End Function

#Region "Properties"
    Public ReadOnly Property IsNew As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property
    Public ReadOnly Property HasChanges As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
        Get
            ' True whenever at least one setter has recorded a value since the last Load, Add,
            ' Update or Clear.
            Dim bHasChanges As Boolean = m_UpdateHash.Count > 0
            If bHasChanges Then
                For Each sKey As String In m_UpdateHash.Keys

                Next
            End If
            Return bHasChanges
        End Get
    End Property
    Private m_dsKeywords As DataSet
    ''' <summary>
    ''' Fetched on first read, or again if the cached set has no table. The table returned is the
    ''' same object that UpdateKeywords reads, so rows a caller adds to it or removes from it are
    ''' what the next Add or Update saves. It returns Nothing only when the fetch could not run.
    ''' </summary>
    Public ReadOnly Property Keywords As DataTable
        Get
            If m_dsKeywords Is Nothing OrElse m_dsKeywords.Tables.Count = 0 Then
                Call GetKeywords()
            End If
            If m_dsKeywords IsNot Nothing AndAlso m_dsKeywords.Tables.Count > 0 Then
                Return m_dsKeywords.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private m_dsPeople As DataSet
    Public ReadOnly Property People As DataTable
        Get
            If m_dsPeople Is Nothing OrElse m_dsPeople.Tables.Count = 0 Then
                Call GetPeople()
            End If
            If m_dsPeople IsNot Nothing AndAlso m_dsPeople.Tables.Count > 0 Then
                Return m_dsPeople.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Private m_dsMailingLists As DataSet
    Public ReadOnly Property MailingLists As DataTable
        Get
            If m_dsMailingLists Is Nothing OrElse m_dsMailingLists.Tables.Count = 0 Then
                Call GetMailingLists()
            End If
            If m_dsMailingLists IsNot Nothing AndAlso m_dsMailingLists.Tables.Count > 0 Then
                Return m_dsMailingLists.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Only reads the client reference. The instance starts with empty defaults and IsNew True
    ''' until Load or Add succeeds.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase, ByVal _bIsReplica As Boolean)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsNew = True
        m_bIsReplica = _bIsReplica
    End Sub

    ''' <summary>
    ''' Starts from Clear, so a column holding DBNull keeps its default of 0 or "". Values go
    ''' through the property setters, which fill the change hash and raise events, so the hash is
    ''' emptied again once every field is set. Returns False without an exception when no row
    ''' matches, leaving the instance cleared and new. The reader is closed in Finally on every
    ''' path.
    ''' </summary>
    Public Function Load(ByVal _OrganizationID As Integer) As Boolean Implements IDatabaseObject.Load

        Dim sSelect As String
        Dim bSuccess As Boolean
        Dim dr As IDataReader = Nothing

        bSuccess = False
        Try
            Me.Clear()

            ' The key is an Integer, so it is concatenated as plain digits.
            sSelect = "SELECT * FROM [Organizations] WHERE OrganizationID= " & _OrganizationID
            dr = m_oDataClient.ExecuteReader(sSelect)
            ' Only the first returned row is read.
            If dr.Read() Then
                If Not IsDBNull(dr("OrganizationID")) Then
                    ' Assigned to the field because OrganizationID has no setter.
                    m_iOrganizationID = dr("OrganizationID")
                End If
                If Not IsDBNull(dr("ParentID")) Then
                    Me.ParentID = dr("ParentID")
                End If
                If Not IsDBNull(dr("OrgName")) Then
                    Me.OrgName = dr("OrgName")
                End If
                If Not IsDBNull(dr("OrgTypeID")) Then
                    Me.OrgTypeID = dr("OrgTypeID")
                End If
                If Not IsDBNull(dr("CommFormatID")) Then
                    Me.CommFormatID = dr("CommFormatID")
                End If
                If Not IsDBNull(dr("POC")) Then
                    Me.POC = dr("POC")
                End If
                If Not IsDBNull(dr("Address")) Then
                    Me.Address = dr("Address")
                End If
                If Not IsDBNull(dr("Address2")) Then
                    Me.Address2 = dr("Address2")
                End If
                If Not IsDBNull(dr("City")) Then
                    Me.City = dr("City")
                End If
                If Not IsDBNull(dr("StateID")) Then
                    Me.StateID = dr("StateID")
                End If
                If Not IsDBNull(dr("ZipCode")) Then
                    Me.ZipCode = dr("ZipCode")
                End If
                If Not IsDBNull(dr("Zip9")) Then
                    Me.Zip9 = dr("Zip9")
                End If
                If Not IsDBNull(dr("Phone")) Then
                    ' The four phone-style columns pass through StringFormatting.MakeNumeric on
                    ' load. TakePhonesAsLoaded repeats this after a save so that the baseline
                    ' matches what a later reload produces.
                    Me.Phone = StringFormatting.MakeNumeric(dr("Phone"))
                End If
                If Not IsDBNull(dr("Extension")) Then
                    Me.Extension = StringFormatting.MakeNumeric(dr("Extension"))
                End If
                If Not IsDBNull(dr("Email")) Then
                    Me.Email = dr("Email")
                End If
                If Not IsDBNull(dr("Fax")) Then
                    Me.Fax = StringFormatting.MakeNumeric(dr("Fax"))
                End If
                If Not IsDBNull(dr("TTY")) Then
                    Me.TTY = StringFormatting.MakeNumeric(dr("TTY"))
                End If
                If Not IsDBNull(dr("Notes")) Then
                    Me.Notes = dr("Notes")
                End If
                If Not IsDBNull(dr("Hours")) Then
                    Me.Hours = dr("Hours")
                End If
                If Not IsDBNull(dr("Comments")) Then
                    Me.Comments = dr("Comments")
                End If
                If Not IsDBNull(dr("FNCODE")) Then
                    Me.FNCODE = dr("FNCODE")
                End If
                If Not IsDBNull(dr("SiteID")) Then
                    Me.SiteID = dr("SiteID")
                End If
                If Not IsDBNull(dr("acronym")) Then
                    Me.acronym = dr("acronym")
                End If
                If Not IsDBNull(dr("HRANumber")) Then
                    Me.HRANumber = dr("HRANumber")
                End If
                If Not IsDBNull(dr("WebSite")) Then
                    Me.WebSite = dr("WebSite")
                End If

                ' Without this step, every loaded value would look like a pending change and the
                ' next Update would rewrite the whole row.
                m_UpdateHash.Clear()
                ' This baseline is what Update's concurrency check compares a fresh reload
                ' against.
                Me.m_OriginalHashCode = Me.ToString().GetHashCode
                m_bIsNew = False
                bSuccess = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
            dr = Nothing
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Writes one "Name: value" line per field in a fixed order, headed by the class name. The text
    ''' serves both for display and as the input to GetHashCode and the baseline. Adding a field
    ''' here changes both sides of the comparison in the same way.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim sb As New StringBuilder("GARVADOR.Core::cOrganization" & Environment.NewLine)
        sb.Append("OrganizationID: " & OrganizationID & Environment.NewLine)
        sb.Append("ParentID: " & ParentID & Environment.NewLine)
        sb.Append("OrgName: " & OrgName & Environment.NewLine)
        sb.Append("OrgTypeID: " & OrgTypeID & Environment.NewLine)
        sb.Append("CommFormatID: " & CommFormatID & Environment.NewLine)
        sb.Append("POC: " & POC & Environment.NewLine)
        sb.Append("Address: " & Address & Environment.NewLine)
        sb.Append("Address2: " & Address2 & Environment.NewLine)
        sb.Append("City: " & City & Environment.NewLine)
        sb.Append("StateID: " & StateID & Environment.NewLine)
        sb.Append("ZipCode: " & ZipCode & Environment.NewLine)
        sb.Append("Zip9: " & Zip9 & Environment.NewLine)
        sb.Append("Phone: " & Phone & Environment.NewLine)
        sb.Append("Extension: " & Extension & Environment.NewLine)
        sb.Append("Email: " & Email & Environment.NewLine)
        sb.Append("Fax: " & Fax & Environment.NewLine)
        sb.Append("TTY: " & TTY & Environment.NewLine)
        sb.Append("Notes: " & Notes & Environment.NewLine)
        sb.Append("Hours: " & Hours & Environment.NewLine)
        sb.Append("Comments: " & Comments & Environment.NewLine)
        sb.Append("FNCODE: " & FNCODE & Environment.NewLine)
        sb.Append("SiteID: " & SiteID & Environment.NewLine)
        sb.Append("acronym: " & acronym & Environment.NewLine)
        sb.Append("HRANumber: " & HRANumber & Environment.NewLine)
        sb.Append("WebSite: " & WebSite & Environment.NewLine)
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Writes the fields directly, bypassing the setters, so no events fire and no hash entries are
    ''' made. The cached Keywords, People and MailingLists sets are not touched.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        ' Clear the updateHash - this gets called in case we had an existing record loaded and want to create a new one.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        ' Set the original hash code to 0 - this is used to determine if the underlying data has changed
        ' If it is 0 it is a new record so no check for update should happen.
        m_OriginalHashCode = 0

        ' Clear the fields
        m_iOrganizationID = 0
        m_iParentID = 0
        m_sOrgName = ""
        m_iOrgTypeID = 0
        m_iCommFormatID = 0
        m_sPOC = ""
        m_sAddress = ""
        m_sAddress2 = ""
        m_sCity = ""
        m_iStateID = 0
        m_sZipCode = ""
        m_sZip9 = ""
        m_sPhone = ""
        m_sExtension = ""
        m_sEmail = ""
        m_sFax = ""
        m_sTTY = ""
        m_sNotes = ""
        m_sHours = ""
        m_sComments = ""
        m_iFNCODE = 0
        m_iSiteID = 0
        m_sacronym = ""
        m_sHRANumber = ""
        m_sWebSite = ""
        m_bIsNew = True
    End Sub
    ''' <summary>
    ''' Order of work: reject new records, optionally compare against the database, write the
    ''' changed columns, then reset the hash and baseline. The three junction updates run even when
    ''' no field changed. The method either returns True or throws.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim bReturnValue As Boolean = False
        Dim sUpdate As String
        Dim de As IDictionaryEnumerator
        Dim oLoadedRecord As cOrganization

        If Me.IsNew Then
            Throw New InvalidOperationException("For a new Organization, you must call AddNew() before calling Update().")
        End If
        Try
            If Me.HasChanges Then
                If CheckForDifferences Then
                    ' The comparison instance shares this data client. If the row has been
                    ' deleted, its Load returns False and its cleared fields hash differently from
                    ' the baseline, so the exception below is thrown.
                    oLoadedRecord = New cOrganization(m_oDataClient, m_bIsReplica)
                    oLoadedRecord.Load(Me.OrganizationID)
                    ' For example, the baseline was taken while OrgName was "A" and another save
                    ' has since stored "B". The reloaded text differs, so the exception is thrown
                    ' before any SQL runs and the pending hash is kept.
                    If oLoadedRecord.GetHashCode <> m_OriginalHashCode Then
                        Throw New UnderlyingDataHasChangedException
                    End If
                End If

                de = m_UpdateHash.GetEnumerator
                sUpdate = "UPDATE [Organizations] SET "
                Do While de.MoveNext
                    ' Values are typed by their boxed value. Integers go in unquoted, empty
                    ' strings become null, and other strings go through Quote. Hash {OrgTypeID: 3,
                    ' Notes: ""} on row 12 gives "UPDATE [Organizations] SET OrgTypeID = 3, Notes
                    ' = null WHERE OrganizationID=12", with the column order set by the Hashtable.
                    If IsNumeric(de.Value) AndAlso Not TypeOf de.Value Is String Then
                        sUpdate &= de.Key & " = " & de.Value & ", "
                    ElseIf IsDate(de.Value) AndAlso Not TypeOf de.Value Is String Then
                        If de.Value = Nothing OrElse de.Value = Date.MinValue Then
                            sUpdate &= de.Key & " = null, "
                        Else
                            sUpdate &= de.Key & " = " & m_oDataClient.FormatDate(de.Value) & ", "
                        End If
                    ElseIf (de.Key = "Notes" AndAlso de.Value = "") OrElse (TryCast(de.Value, String) = String.Empty) Then
                        sUpdate &= de.Key & " = null, "
                    Else
                        ' This assumes that everything else should be quoted, so if you pass in a bit field or some other
                        ' implicit type, you may have an issue.
                        sUpdate &= de.Key & " = " & fenvibex.DataTools.CDataClientBase.Quote(de.Value) & ", "
                    End If
                Loop
                ' Removes the trailing ", ". HasChanges guarantees at least one column was
                ' appended, so the string always ends with one.
                sUpdate = sUpdate.Remove(sUpdate.Length - 2, 2)
                ' The row is addressed by the stored key, not by anything in the hash.
                sUpdate &= " WHERE OrganizationID=" & m_iOrganizationID
                m_oDataClient.ExecuteNonQuery(sUpdate)
                ' Clear the updateHash - this gets called in case we had an existing record loaded and want to create a new one.
                m_UpdateHash.Clear()

                ' Rebuild the OriginalHashCode, with the phones in the digits-only form that Load gives them
                TakePhonesAsLoaded()
                ' The new baseline comes from the values just written, with phones normalized, so
                ' an immediate second Update with the check on will not report a conflict caused
                ' by this save.
                m_OriginalHashCode = Me.ToString.GetHashCode()

                ' Record is no longer new.
                m_bIsNew = False

            End If
            ' Update keywords whether or not there are field changes.
            Me.UpdateKeywords()
            ' Update People whether or not there are field changes.
            Me.UpdatePeople()
            ' Update Mailing Lists whether or not there are field changes.
            Me.UpdateMailingLists()
            ' Reached only when the field write and all three junction updates finished without
            ' throwing.
            bReturnValue = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue
    End Function

    ''' <summary>
    ''' Holds the phones in the digits-only form that Load gives them, so a baseline taken after
    ''' a save matches the row as a reload reads it.
    ''' </summary>
    Private Sub TakePhonesAsLoaded()
        ' Changes the fields directly, so no change-hash entries or events are produced. It must
        ' run before the baseline is taken.
        m_sPhone = StringFormatting.MakeNumeric(m_sPhone)
        m_sExtension = StringFormatting.MakeNumeric(m_sExtension)
        m_sFax = StringFormatting.MakeNumeric(m_sFax)
        m_sTTY = StringFormatting.MakeNumeric(m_sTTY)
    End Sub

    ''' <summary>
    ''' Replaces all keyword links at once: it deletes every junction row for this organization,
    ''' then inserts one row per non-null KeywordID in the cached table, all in one transaction. It
    ''' is skipped when there is no key or the keywords were never fetched, so links nobody read are
    ''' left alone.
    ''' </summary>
    Private Sub UpdateKeywords()
        Dim dt As DataTable
        Dim i As Integer
        If Me.OrganizationID > 0 Then
            If Not m_dsKeywords Is Nothing AndAlso m_dsKeywords.Tables.Count <> 0 Then
                Try
                    ' The rows to insert come from SelectDTDistinct over KeywordID, applied to the
                    ' cached table.
                    dt = CDataClientBase.SelectDTDistinct(m_dsKeywords.Tables(0), "KeywordID")

                    m_oDataClient.BeginTransaction()
                    m_oDataClient.ExecuteNonQuery("DELETE FROM [Organization-Keyword Junction] WHERE OrganizationID = " & Me.OrganizationID)
                    i = 0
                    If dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            ' Rows with a null KeywordID are skipped rather than inserted.
                            If Not IsDBNull(dr("KeywordID")) Then
                                Dim sSQL As String = "INSERT INTO [Organization-Keyword Junction] (KeywordID, OrganizationID) VALUES (" & dr("KeywordID") & ", " & Me.OrganizationID & ")"
                                i += Me.m_oDataClient.ExecuteNonQuery(sSQL)
                            End If
                        Next
                    End If
                    ' Commit and rollback happen only while the client reports an open
                    ' transaction.
                    If m_oDataClient.TransactionIsOpen Then
                        m_oDataClient.CommitTransaction()
                    End If
                    ' Refetching disposes the old DataSet, so a table obtained earlier from
                    ' Keywords is not the one now cached.
                    Call GetKeywords()
                Catch ex As Exception
                    If m_oDataClient.TransactionIsOpen Then
                        Me.m_oDataClient.RollBackTransaction()
                    End If
                    Throw ex
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same delete-then-insert pattern as UpdateKeywords, applied to the mailing-list junction and
    ''' MailingListID, and skipped unless MailingLists has been fetched.
    ''' </summary>
    Private Sub UpdateMailingLists()
        Dim dt As DataTable
        If Me.OrganizationID > 0 Then
            If Not m_dsMailingLists Is Nothing AndAlso m_dsMailingLists.Tables.Count <> 0 Then
                Try
                    dt = CDataClientBase.SelectDTDistinct(m_dsMailingLists.Tables(0), "MailingListID")

                    m_oDataClient.BeginTransaction()
                    m_oDataClient.ExecuteNonQuery("DELETE FROM [Organization-Mailing Junction] WHERE OrganizationID = " & Me.OrganizationID)
                    If dt.Rows.Count > 0 Then
                        For Each dr As DataRow In dt.Rows
                            If Not IsDBNull(dr("MailingListID")) Then
                                Dim sSQL As String = "INSERT INTO [Organization-Mailing Junction] (OrganizationID, MailingListID) VALUES (" & Me.OrganizationID & ", " & dr("MailingListID") & ")"
                                m_oDataClient.ExecuteNonQuery(sSQL)
                            End If
                        Next
                    End If
                    If m_oDataClient.TransactionIsOpen Then
                        m_oDataClient.CommitTransaction()
                    End If
                    Call GetMailingLists()
                Catch ex As Exception
                    If m_oDataClient.TransactionIsOpen Then
                        Me.m_oDataClient.RollBackTransaction()
                    End If
                    Throw ex
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike keywords, people links are compared against the database rather than replaced. Person
    ''' IDs present only in the database are deleted, those present only in the cache are inserted,
    ''' and rows for both are left untouched. For example, with the database holding {1, 2} and the
    ''' cache {2, 3}, it inserts 3, deletes 1 and keeps 2.
    ''' </summary>
    Private Sub UpdatePeople()
        Dim dtPeopleToAdd As DataTable
        Dim dtPeopleToRemove As ArrayList
        Dim dsPeople As DataSet
        Dim iAffected As Integer
        Dim dr As DataTableReader = Nothing
        If Me.OrganizationID > 0 Then
            If Not m_dsPeople Is Nothing AndAlso m_dsPeople.Tables.Count <> 0 Then
                Try
                    dtPeopleToAdd = CDataClientBase.SelectDTDistinct(m_dsPeople.Tables(0), "PersonID")

                    m_oDataClient.BeginTransaction()

                    dtPeopleToRemove = New ArrayList
                    dsPeople = New DataSet
                    ' Reads the current non-null person links inside the same transaction as the
                    ' later inserts and deletes.
                    m_oDataClient.DataAdapter("Select distinct PersonID from [People-Organization-Position Junction] where PersonID is not Null and OrganizationID = " & Me.OrganizationID).Fill(dsPeople)
                    dr = dsPeople.Tables(0).CreateDataReader
                    Do While dr.Read
                        ' The filter text becomes, for example, "PersonID = 5", which is matched
                        ' against the deduplicated cached rows.
                        If dtPeopleToAdd.Select("PersonID = " & dr("PersonID")).Length = 0 Then
                            dtPeopleToRemove.Add(Convert.ToInt32(dr("PersonID")))
                        End If
                    Loop
                    dr.Close()
                    dr = Nothing

                    iAffected = 0
                    If dtPeopleToAdd.Rows.Count > 0 Then
                        For Each dr2 As DataRow In dtPeopleToAdd.Rows
                            If Not IsDBNull(dr2("PersonID")) Then
                                ' A person already linked in the database is not inserted again,
                                ' which keeps any other columns on the existing junction row.
                                If dsPeople.Tables(0).Select("PersonID = " & dr2("PersonID")).Length = 0 Then
                                    ' Only add rows that are not in the people-orgs-position table.
                                    Dim sSQL As String = "INSERT INTO [People-Organization-Position Junction] (PersonID, OrganizationID, rNew) VALUES (" & dr2("PersonID") & ", " & Me.OrganizationID & ", " & IIf(m_bIsReplica, TriState.True, TriState.False) & ")"
                                    iAffected += Me.m_oDataClient.ExecuteNonQuery(sSQL)
                                End If
                            End If
                        Next
                    End If
                    ' The lookup set is disposed only after the insert pass, which depends on it.
                    dsPeople.Dispose()
                    For Each i As Integer In dtPeopleToRemove
                        m_oDataClient.ExecuteNonQuery("DELETE FROM [People-Organization-Position Junction] WHERE OrganizationID = " & Me.OrganizationID & " and PersonID = " & i)
                    Next

                    If m_oDataClient.TransactionIsOpen Then
                        m_oDataClient.CommitTransaction()
                    End If
                    Call GetPeople()
                Catch ex As Exception
                    ' Closes the reader if the failure happened while it was still open, before
                    ' rolling back.
                    If Not dr Is Nothing Then dr.Close()

                    If m_oDataClient.TransactionIsOpen Then
                        Me.m_oDataClient.RollBackTransaction()
                    End If

                    Throw ex
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Throws away the cached keyword set and queries it again. The inner join returns only links
    ''' whose keyword row exists.
    ''' </summary>
    Private Sub GetKeywords()
        Dim sb As CBuildSQL
        If Not m_dsKeywords Is Nothing Then
            m_dsKeywords.Dispose()
        End If
        m_dsKeywords = Nothing

        If Not m_oDataClient Is Nothing Then
            sb = New CBuildSQL
            sb.SQL = "Select [Organization-Keyword Junction].KeywordID from [Organization-Keyword Junction] INNER JOIN [Keywords] ON " & _
                        "([Organization-Keyword Junction].KeywordID = [Keywords].KeywordID)"
            ' A new record gets the always-false condition "0=1", which yields an empty table that
            ' still has the KeywordID column, so callers can add rows before calling Add.
            If Me.IsNew Then
                sb.AddItem("0=1")
            Else
                sb.AddItem("[Organization-Keyword Junction].OrganizationID = " & Me.OrganizationID)
            End If
            m_dsKeywords = New DataSet
            m_oDataClient.DataAdapter(sb.SQL).Fill(m_dsKeywords)
            ' The table is renamed with the key appended, for example "Keywords12", or "Keywords0"
            ' while the record is new.
            m_dsKeywords.Tables(0).TableName = "Keywords" & Me.OrganizationID.ToString
            RaiseEvent KeywordsChanged(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Same refresh as GetKeywords for mailing lists. The join to the code table returns only links
    ''' to existing list codes.
    ''' </summary>
    Private Sub GetMailingLists()
        Dim sb As CBuildSQL
        If Not m_dsMailingLists Is Nothing Then
            m_dsMailingLists.Dispose()
        End If
        m_dsMailingLists = Nothing

        If Not m_oDataClient Is Nothing Then
            sb = New CBuildSQL
            sb.SQL = "Select [Organization-Mailing Junction].MailingListID from [Organization-Mailing Junction] INNER JOIN [Mailing List Codes] ON " & _
                        "([Organization-Mailing Junction].MailingListID = [Mailing List Codes].MailingListID)"
            If Me.IsNew Then
                sb.AddItem("0=1")
            Else
                ' Junction rows with a null MailingListID are left out of the cache, so
                ' UpdateMailingLists drops them when it rewrites the links.
                sb.AddItem("[Organization-Mailing Junction].MailingListID is not Null")
                sb.AddItem("[Organization-Mailing Junction].OrganizationID = " & Me.OrganizationID)
            End If
            m_dsMailingLists = New DataSet
            m_oDataClient.DataAdapter(sb.SQL).Fill(m_dsMailingLists)
            m_dsMailingLists.Tables(0).TableName = "MailingLists" & Me.OrganizationID.ToString
            RaiseEvent MailingListsChanged(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Same refresh for people, but with a plain select on the junction table and no join.
    ''' </summary>
    Private Sub GetPeople()
        Dim sb As CBuildSQL
        If Not m_dsPeople Is Nothing Then
            m_dsPeople.Dispose()
        End If
        m_dsPeople = Nothing

        If Not m_oDataClient Is Nothing Then
            sb = New CBuildSQL
            sb.SQL = "Select PersonID from [People-Organization-Position Junction]"
            If Me.IsNew Then
                sb.AddItem("0=1")
            Else
                sb.AddItem("OrganizationID = " & Me.OrganizationID)
            End If
            m_dsPeople = New DataSet
            m_oDataClient.DataAdapter(sb.SQL).Fill(m_dsPeople)
            m_dsPeople.Tables(0).TableName = "People" & Me.OrganizationID.ToString
            RaiseEvent PeopleChanged(Me, New EventArgs())
        End If
    End Sub
    ''' <summary>
    ''' Removes the four junction tables' rows first and the Organizations row last, all in one
    ''' transaction that is rolled back on failure. Afterwards IsNew is True, so Update will refuse
    ''' to run, but the fields, the key and the cached sets are kept.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim sSQL As String
        Dim bReturnValue As Boolean = False

        Try
            m_oDataClient.BeginTransaction()

            sSQL = "DELETE FROM [Organization-Keyword Junction] WHERE OrganizationID = " & Me.OrganizationID.ToString
            m_oDataClient.ExecuteNonQuery(sSQL)
            sSQL = "DELETE FROM [People-Organization-Position Junction] WHERE OrganizationID = " & Me.OrganizationID.ToString
            m_oDataClient.ExecuteNonQuery(sSQL)
            sSQL = "DELETE FROM [People-Referrals-Orgs Junction] WHERE OrganizationID = " & Me.OrganizationID.ToString
            m_oDataClient.ExecuteNonQuery(sSQL)
            sSQL = "DELETE FROM [Organization-Mailing Junction] WHERE OrganizationID = " & Me.OrganizationID.ToString
            m_oDataClient.ExecuteNonQuery(sSQL)
            sSQL = "DELETE FROM [Organizations] WHERE OrganizationID = " & Me.OrganizationID.ToString
            m_oDataClient.ExecuteNonQuery(sSQL)

            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.CommitTransaction()
            End If

            m_bIsNew = True

            bReturnValue = True
        Catch ex As Exception
            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.RollBackTransaction()
            End If
            Throw ex
        End Try

        Return bReturnValue
    End Function
    ''' <summary>
    ''' Does not check IsNew. Each field is written in the same order as the column list. Zero
    ''' integers and empty strings become Null, because VB compares "" equal to Nothing. For
    ''' example, StateID 0 and OrgName "" both insert as Null. Phones are written as given.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim bReturnValue As Boolean = False
        Dim sInsert As String

        Try
            sInsert = "INSERT INTO [Organizations] (ParentID, OrgName, OrgTypeID, CommFormatID, POC, Address, Address2, City, StateID, ZipCode, Zip9, Phone, Extension, Email, Fax, TTY, Notes, Hours, Comments, FNCODE, SiteID, acronym, HRANumber, WebSite, "
            ' Removes the trailing ", " after WebSite, which leaves the column list ready to be
            ' closed by ") VALUES (".
            sInsert = sInsert.Remove(sInsert.Length - 2, 2)
            sInsert &= ") VALUES (" & _
                IIf(m_iParentID <> 0, m_iParentID, "Null") & ", " & _
                IIf(m_sOrgName <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sOrgName), "Null") & ", " & _
                IIf(m_iOrgTypeID <> 0, m_iOrgTypeID, "Null") & ", " & _
                IIf(m_iCommFormatID <> 0, m_iCommFormatID, "Null") & ", " & _
                IIf(m_sPOC <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sPOC), "Null") & ", " & _
                IIf(m_sAddress <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sAddress), "Null") & ", " & _
                IIf(m_sAddress2 <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sAddress2), "Null") & ", " & _
                IIf(m_sCity <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sCity), "Null") & ", " & _
                IIf(m_iStateID <> 0, m_iStateID, "Null") & ", " & _
                IIf(m_sZipCode <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sZipCode), "Null") & ", " & _
                IIf(m_sZip9 <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sZip9), "Null") & ", " & _
                IIf(m_sPhone <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sPhone), "Null") & ", " & _
                IIf(m_sExtension <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sExtension), "Null") & ", " & _
                IIf(m_sEmail <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sEmail), "Null") & ", " & _
                IIf(m_sFax <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sFax), "Null") & ", " & _
                IIf(m_sTTY <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sTTY), "Null") & ", " & _
                IIf(m_sNotes <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sNotes), "Null") & ", " & _
                IIf(m_sHours <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sHours), "Null") & ", " & _
                IIf(m_sComments <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sComments), "Null") & ", " & _
                IIf(m_iFNCODE <> 0, m_iFNCODE, "Null") & ", " & _
                IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", " & _
                IIf(m_sacronym <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sacronym), "Null") & ", " & _
                IIf(m_sHRANumber <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sHRANumber), "Null") & ", " & _
                IIf(m_sWebSite <> Nothing, fenvibex.DataTools.CDataClientBase.Quote(m_sWebSite), "Null") & ", " & _
                ""
            ' The final empty piece leaves the values list ending in ", ", which this line
            ' removes.
            sInsert = sInsert.Remove(sInsert.Length - 2, 2)
            sInsert &= ")"
            ' The new row's key is read back with the insert.
            m_iOrganizationID = m_oDataClient.ExecuteInsert(sInsert)

            ' Must be cleared before the Get routines run inside the junction updates. Otherwise
            ' they would use the "0=1" filter instead of the new key.
            m_bIsNew = False

            ' Clear the updateHash - this gets called in case we had an existing record loaded and want to create a new one.
            m_UpdateHash.Clear()

            ' Rebuild the OriginalHashCode, with the phones in the digits-only form that Load gives them
            TakePhonesAsLoaded()
            ' Baseline for the first Update, taken after the phones are normalized so that it
            ' matches a reload.
            m_OriginalHashCode = Me.ToString.GetHashCode()

            ' Update keywords after the record is created.
            Call UpdateKeywords()
            ' Links are written only for sets that were fetched before Add, for example by reading
            ' People on the new instance and adding rows to the empty table it returns.
            Call UpdatePeople()
            Call UpdateMailingLists()

            bReturnValue = True
        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue
    End Function
    ''' <summary>
    ''' Looks up a name without building or loading an instance. The format "{0:#0}" renders the ID
    ''' as plain digits, with at least one digit.
    ''' </summary>
    Public Shared Function GetName(ByRef dataClient As fenvibex.DataTools.CDataClientBase, ByVal orgId As Integer) As String
        Dim result As String = String.Empty
        Dim code As Object = dataClient.ExecuteScalar(String.Format("SELECT OrgName FROM Organizations Where OrganizationID = {0:#0}", orgId))
        ' A DBNull result gives String.Empty.
        If Not IsDBNull(code) Then
            result = Convert.ToString(code)
        End If
        Return result
    End Function
End Class
