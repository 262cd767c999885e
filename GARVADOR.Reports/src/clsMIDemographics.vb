' Maps one row of the ConsumerDemographics table to an object of integer counts. Through a shared
' CDataClientBase it loads the row by ID, inserts the object as a new row, writes back only
' changed columns and deletes the row. Each property setter records its column name and new value
' in m_UpdateHash and raises a matching Changed event, so Update can build its SET clause from
' that table alone. Load, Add and Update each end by emptying m_UpdateHash and storing the hash of
' ToString in m_OriginalHashCode. With CheckForDifferences, Update reloads the row into a second
' instance and compares hashes before writing.
Imports fenvibex.DataTools

''' <summary>
''' A typical life is New, then either set properties and call Add, or call Load, change properties
''' and call Update. IsNew and HasChanges report where the object stands in that cycle, and Delete
''' returns it to the new state without clearing its values.
''' </summary>
Public Class clsMIDemographics
    Implements IDatabaseObject

#Region " Members "

    ''' <summary>
    ''' Snapshot of GetHashCode taken at the end of a successful Load, Add or Update. Update
    ''' compares a freshly loaded copy against it to detect that the row changed underneath. It is
    ''' zero after construction and after Clear.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' Row key. Only Load, Add and Clear write it, since the ID property is read-only. It stays 0
    ''' until a row is loaded or inserted.
    ''' </summary>
    Private m_iID As Integer = 0
    Private m_iReportID As Integer = 0
    ''' <summary>
    ''' Every count defaults to 0, and 0 also stands for "no value". Add writes 0 as SQL Null, and
    ''' Load leaves a Null column at the 0 set by Clear, so a zero survives a round trip through the
    ''' database unchanged.
    ''' </summary>
    Private m_iPartConsumers_IndividualServices As Integer = 0
    Private m_iPartConsumers_OtherConsumers As Integer = 0
    Private m_iGender_Male As Integer = 0
    Private m_iGender_Female As Integer = 0
    Private m_iGender_Unknown As Integer = 0
    Private m_iAge_Under5 As Integer = 0
    Private m_iAge_5to19 As Integer = 0
    Private m_iAge_20to24 As Integer = 0
    Private m_iAge_25to59 As Integer = 0
    Private m_iAge_60andUp As Integer = 0
    Private m_iAge_NotReported As Integer = 0
    Private m_iDisability_Cognitive As Integer = 0
    Private m_iDisability_Mental As Integer = 0
    Private m_iDisability_Physical As Integer = 0
    Private m_iDisability_Hearing As Integer = 0
    Private m_iDisability_Vision As Integer = 0
    Private m_iDisability_Multiple As Integer = 0
    Private m_iDisability_Other As Integer = 0
    Private m_iDisability_Unknown As Integer = 0
    Private m_iEthnicity_AfricanAmerican As Integer = 0
    Private m_iEthnicity_AmerIndian As Integer = 0
    Private m_iEthnicity_Asian As Integer = 0
    Private m_iEthnicity_Hispanic As Integer = 0
    Private m_iEthnicity_NonHispanic As Integer = 0
    Private m_iEthnicity_Pacific As Integer = 0
    Private m_iEthnicity_White As Integer = 0
    Private m_iEthnicity_Unknown As Integer = 0

#End Region

#Region " DatabaseObject Implementation "

    ''' <summary>
    ''' Identifies the object through the interface by returning ID, so it is 0 until Load or Add
    ''' has set the key.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return ID
        End Get
    End Property

    Public Sub ReLoad() Implements IDatabaseObject.ReLoad

        ' For an Integer, Nothing is 0, so the reload runs only when the object already has a key
        ' from Load or Add.
        If ID <> Nothing Then
            ' The key is copied first because Clear resets m_iID to 0, and Load needs the original
            ' value afterwards.
            Dim iID As Integer = ID
            Me.Clear()
            Me.Load(iID)
        End If

    End Sub

    ''' <summary>
    ''' Declared Shadows rather than Overrides, so this version is reached through the class or the
    ''' interface but not through an Object reference. Because it hashes the ToString text, two
    ''' instances with identical field values give the same code, which is what Update's comparison
    ''' relies on.
    ''' </summary>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString().GetHashCode()
    End Function

#End Region

#Region " Public Properties "

#Region " Events Raisers "

    ''' <summary>
    ''' Each event is raised only from its property setter, and only when the new value differs from
    ''' the stored one. Load assigns through the setters, so handlers also fire while a row is being
    ''' loaded, once per non-zero column.
    ''' </summary>
    Public Event ReportIDChanged As EventHandler
    Public Event PartConsumers_IndividualServicesChanged As EventHandler
    Public Event PartConsumers_OtherConsumersChanged As EventHandler
    Public Event Gender_MaleChanged As EventHandler
    Public Event Gender_FemaleChanged As EventHandler
    Public Event Gender_UnknownChanged As EventHandler
    Public Event Age_Under5Changed As EventHandler
    Public Event Age_5to19Changed As EventHandler
    Public Event Age_20to24Changed As EventHandler
    Public Event Age_25to59Changed As EventHandler
    Public Event Age_60andUpChanged As EventHandler
    Public Event Age_NotReportedChanged As EventHandler
    Public Event Disability_CognitiveChanged As EventHandler
    Public Event Disability_MentalChanged As EventHandler
    Public Event Disability_PhysicalChanged As EventHandler
    Public Event Disability_HearingChanged As EventHandler
    Public Event Disability_VisionChanged As EventHandler
    Public Event Disability_MultipleChanged As EventHandler
    Public Event Disability_OtherChanged As EventHandler
    Public Event Disability_UnknownChanged As EventHandler
    Public Event Ethnicity_AfricanAmericanChanged As EventHandler
    Public Event Ethnicity_AmerIndianChanged As EventHandler
    Public Event Ethnicity_AsianChanged As EventHandler
    Public Event Ethnicity_HispanicChanged As EventHandler
    Public Event Ethnicity_NonHispanicChanged As EventHandler
    Public Event Ethnicity_PacificChanged As EventHandler
    Public Event Ethnicity_WhiteChanged As EventHandler
    Public Event Ethnicity_UnknownChanged As EventHandler

#End Region

    ''' <summary>
    ''' No setter exists. The key changes only through Load, Add or Clear.
    ''' </summary>
    Public ReadOnly Property ID As Integer
        Get
            Return m_iID
        End Get
    End Property

    ''' <summary>
    ''' Every data property below follows this pattern. An unchanged value is ignored, so it neither
    ''' marks the object dirty nor raises an event. A changed value is stored, recorded in
    ''' m_UpdateHash and announced.
    ''' </summary>
    Public Property ReportID As Integer
        Get
            Return m_iReportID
        End Get
        Set(value As Integer)
            If m_iReportID <> value Then
                m_iReportID = value
                ' The key must be the exact column name, because Update writes each key straight
                ' into the SET clause. A second change to the same property overwrites the earlier
                ' entry instead of adding a duplicate. For example, setting 3 and then 5 leaves
                ' one entry with the value 5.
                If m_UpdateHash.ContainsKey("ReportID") Then
                    m_UpdateHash("ReportID") = m_iReportID
                Else
                    m_UpdateHash.Add("ReportID", m_iReportID)
                End If
                RaiseEvent ReportIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ReportID, with the column name PartConsumers_IndividualServices as the
    ''' change-register key.
    ''' </summary>
    Public Property PartConsumers_IndividualServices As Integer
        Get
            Return m_iPartConsumers_IndividualServices
        End Get
        Set(value As Integer)
            If m_iPartConsumers_IndividualServices <> value Then
                m_iPartConsumers_IndividualServices = value
                If m_UpdateHash.ContainsKey("PartConsumers_IndividualServices") Then
                    m_UpdateHash("PartConsumers_IndividualServices") = m_iPartConsumers_IndividualServices
                Else
                    m_UpdateHash.Add("PartConsumers_IndividualServices", m_iPartConsumers_IndividualServices)
                End If
                RaiseEvent PartConsumers_IndividualServicesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property PartConsumers_OtherConsumers As Integer
        Get
            Return m_iPartConsumers_OtherConsumers
        End Get
        Set(value As Integer)
            If m_iPartConsumers_OtherConsumers <> value Then
                m_iPartConsumers_OtherConsumers = value
                If m_UpdateHash.ContainsKey("PartConsumers_OtherConsumers") Then
                    m_UpdateHash("PartConsumers_OtherConsumers") = m_iPartConsumers_OtherConsumers
                Else
                    m_UpdateHash.Add("PartConsumers_OtherConsumers", m_iPartConsumers_OtherConsumers)
                End If
                RaiseEvent PartConsumers_OtherConsumersChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The gender, age, disability and ethnicity properties that follow repeat the ReportID
    ''' pattern, each keyed by its own column name.
    ''' </summary>
    Public Property Gender_Male As Integer
        Get
            Return m_iGender_Male
        End Get
        Set(value As Integer)
            If m_iGender_Male <> value Then
                m_iGender_Male = value
                If m_UpdateHash.ContainsKey("Gender_Male") Then
                    m_UpdateHash("Gender_Male") = m_iGender_Male
                Else
                    m_UpdateHash.Add("Gender_Male", m_iGender_Male)
                End If
                RaiseEvent Gender_MaleChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Gender_Female As Integer
        Get
            Return m_iGender_Female
        End Get
        Set(value As Integer)
            If m_iGender_Female <> value Then
                m_iGender_Female = value
                If m_UpdateHash.ContainsKey("Gender_Female") Then
                    m_UpdateHash("Gender_Female") = m_iGender_Female
                Else
                    m_UpdateHash.Add("Gender_Female", m_iGender_Female)
                End If
                RaiseEvent Gender_FemaleChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Gender_Unknown As Integer
        Get
            Return m_iGender_Unknown
        End Get
        Set(value As Integer)
            If m_iGender_Unknown <> value Then
                m_iGender_Unknown = value
                If m_UpdateHash.ContainsKey("Gender_Unknown") Then
                    m_UpdateHash("Gender_Unknown") = m_iGender_Unknown
                Else
                    m_UpdateHash.Add("Gender_Unknown", m_iGender_Unknown)
                End If
                RaiseEvent Gender_UnknownChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_Under5 As Integer
        Get
            Return m_iAge_Under5
        End Get
        Set(value As Integer)
            If m_iAge_Under5 <> value Then
                m_iAge_Under5 = value
                If m_UpdateHash.ContainsKey("Age_Under5") Then
                    m_UpdateHash("Age_Under5") = m_iAge_Under5
                Else
                    m_UpdateHash.Add("Age_Under5", m_iAge_Under5)
                End If
                RaiseEvent Age_Under5Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_5to19 As Integer
        Get
            Return m_iAge_5to19
        End Get
        Set(value As Integer)
            If m_iAge_5to19 <> value Then
                m_iAge_5to19 = value
                If m_UpdateHash.ContainsKey("Age_5to19") Then
                    m_UpdateHash("Age_5to19") = m_iAge_5to19
                Else
                    m_UpdateHash.Add("Age_5to19", m_iAge_5to19)
                End If
                RaiseEvent Age_5to19Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_20to24 As Integer
        Get
            Return m_iAge_20to24
        End Get
        Set(value As Integer)
            If m_iAge_20to24 <> value Then
                m_iAge_20to24 = value
                If m_UpdateHash.ContainsKey("Age_20to24") Then
                    m_UpdateHash("Age_20to24") = m_iAge_20to24
                Else
                    m_UpdateHash.Add("Age_20to24", m_iAge_20to24)
                End If
                RaiseEvent Age_20to24Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_25to59 As Integer
        Get
            Return m_iAge_25to59
        End Get
        Set(value As Integer)
            If m_iAge_25to59 <> value Then
                m_iAge_25to59 = value
                If m_UpdateHash.ContainsKey("Age_25to59") Then
                    m_UpdateHash("Age_25to59") = m_iAge_25to59
                Else
                    m_UpdateHash.Add("Age_25to59", m_iAge_25to59)
                End If
                RaiseEvent Age_25to59Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_60andUp As Integer
        Get
            Return m_iAge_60andUp
        End Get
        Set(value As Integer)
            If m_iAge_60andUp <> value Then
                m_iAge_60andUp = value
                If m_UpdateHash.ContainsKey("Age_60andUp") Then
                    m_UpdateHash("Age_60andUp") = m_iAge_60andUp
                Else
                    m_UpdateHash.Add("Age_60andUp", m_iAge_60andUp)
                End If
                RaiseEvent Age_60andUpChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Age_NotReported As Integer
        Get
            Return m_iAge_NotReported
        End Get
        Set(value As Integer)
            If m_iAge_NotReported <> value Then
                m_iAge_NotReported = value
                If m_UpdateHash.ContainsKey("Age_NotReported") Then
                    m_UpdateHash("Age_NotReported") = m_iAge_NotReported
                Else
                    m_UpdateHash.Add("Age_NotReported", m_iAge_NotReported)
                End If
                RaiseEvent Age_NotReportedChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Cognitive As Integer
        Get
            Return m_iDisability_Cognitive
        End Get
        Set(value As Integer)
            If m_iDisability_Cognitive <> value Then
                m_iDisability_Cognitive = value
                If m_UpdateHash.ContainsKey("Disability_Cognitive") Then
                    m_UpdateHash("Disability_Cognitive") = m_iDisability_Cognitive
                Else
                    m_UpdateHash.Add("Disability_Cognitive", m_iDisability_Cognitive)
                End If
                RaiseEvent Disability_CognitiveChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Mental As Integer
        Get
            Return m_iDisability_Mental
        End Get
        Set(value As Integer)
            If m_iDisability_Mental <> value Then
                m_iDisability_Mental = value
                If m_UpdateHash.ContainsKey("Disability_Mental") Then
                    m_UpdateHash("Disability_Mental") = m_iDisability_Mental
                Else
                    m_UpdateHash.Add("Disability_Mental", m_iDisability_Mental)
                End If
                RaiseEvent Disability_MentalChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Physical As Integer
        Get
            Return m_iDisability_Physical
        End Get
        Set(value As Integer)
            If m_iDisability_Physical <> value Then
                m_iDisability_Physical = value
                If m_UpdateHash.ContainsKey("Disability_Physical") Then
                    m_UpdateHash("Disability_Physical") = m_iDisability_Physical
                Else
                    m_UpdateHash.Add("Disability_Physical", m_iDisability_Physical)
                End If
                RaiseEvent Disability_PhysicalChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Hearing As Integer
        Get
            Return m_iDisability_Hearing
        End Get
        Set(value As Integer)
            If m_iDisability_Hearing <> value Then
                m_iDisability_Hearing = value
                If m_UpdateHash.ContainsKey("Disability_Hearing") Then
                    m_UpdateHash("Disability_Hearing") = m_iDisability_Hearing
                Else
                    m_UpdateHash.Add("Disability_Hearing", m_iDisability_Hearing)
                End If
                RaiseEvent Disability_HearingChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Vision As Integer
        Get
            Return m_iDisability_Vision
        End Get
        Set(value As Integer)
            If m_iDisability_Vision <> value Then
                m_iDisability_Vision = value
                If m_UpdateHash.ContainsKey("Disability_Vision") Then
                    m_UpdateHash("Disability_Vision") = m_iDisability_Vision
                Else
                    m_UpdateHash.Add("Disability_Vision", m_iDisability_Vision)
                End If
                RaiseEvent Disability_VisionChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Multiple As Integer
        Get
            Return m_iDisability_Multiple
        End Get
        Set(value As Integer)
            If m_iDisability_Multiple <> value Then
                m_iDisability_Multiple = value
                If m_UpdateHash.ContainsKey("Disability_Multiple") Then
                    m_UpdateHash("Disability_Multiple") = m_iDisability_Multiple
                Else
                    m_UpdateHash.Add("Disability_Multiple", m_iDisability_Multiple)
                End If
                RaiseEvent Disability_MultipleChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Other As Integer
        Get
            Return m_iDisability_Other
        End Get
        Set(value As Integer)
            If m_iDisability_Other <> value Then
                m_iDisability_Other = value
                If m_UpdateHash.ContainsKey("Disability_Other") Then
                    m_UpdateHash("Disability_Other") = m_iDisability_Other
                Else
                    m_UpdateHash.Add("Disability_Other", m_iDisability_Other)
                End If
                RaiseEvent Disability_OtherChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Disability_Unknown As Integer
        Get
            Return m_iDisability_Unknown
        End Get
        Set(value As Integer)
            If m_iDisability_Unknown <> value Then
                m_iDisability_Unknown = value
                If m_UpdateHash.ContainsKey("Disability_Unknown") Then
                    m_UpdateHash("Disability_Unknown") = m_iDisability_Unknown
                Else
                    m_UpdateHash.Add("Disability_Unknown", m_iDisability_Unknown)
                End If
                RaiseEvent Disability_UnknownChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The key string here and in the other ethnicity setters must match both the INSERT column
    ''' list in Add and the column names read in Load.
    ''' </summary>
    Public Property Ethnicity_AfricanAmerican As Integer
        Get
            Return m_iEthnicity_AfricanAmerican
        End Get
        Set(value As Integer)
            If m_iEthnicity_AfricanAmerican <> value Then
                m_iEthnicity_AfricanAmerican = value
                If m_UpdateHash.ContainsKey("Ethnicity_AfricanAmerican") Then
                    m_UpdateHash("Ethnicity_AfricanAmerican") = m_iEthnicity_AfricanAmerican
                Else
                    m_UpdateHash.Add("Ethnicity_AfricanAmerican", m_iEthnicity_AfricanAmerican)
                End If
                RaiseEvent Ethnicity_AfricanAmericanChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_AmerIndian As Integer
        Get
            Return m_iEthnicity_AmerIndian
        End Get
        Set(value As Integer)
            If m_iEthnicity_AmerIndian <> value Then
                m_iEthnicity_AmerIndian = value
                If m_UpdateHash.ContainsKey("Ethnicity_AmerIndian") Then
                    m_UpdateHash("Ethnicity_AmerIndian") = m_iEthnicity_AmerIndian
                Else
                    m_UpdateHash.Add("Ethnicity_AmerIndian", m_iEthnicity_AmerIndian)
                End If
                RaiseEvent Ethnicity_AmerIndianChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_Asian As Integer
        Get
            Return m_iEthnicity_Asian
        End Get
        Set(value As Integer)
            If m_iEthnicity_Asian <> value Then
                m_iEthnicity_Asian = value
                If m_UpdateHash.ContainsKey("Ethnicity_Asian") Then
                    m_UpdateHash("Ethnicity_Asian") = m_iEthnicity_Asian
                Else
                    m_UpdateHash.Add("Ethnicity_Asian", m_iEthnicity_Asian)
                End If
                RaiseEvent Ethnicity_AsianChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_Hispanic As Integer
        Get
            Return m_iEthnicity_Hispanic
        End Get
        Set(value As Integer)
            If m_iEthnicity_Hispanic <> value Then
                m_iEthnicity_Hispanic = value
                If m_UpdateHash.ContainsKey("Ethnicity_Hispanic") Then
                    m_UpdateHash("Ethnicity_Hispanic") = m_iEthnicity_Hispanic
                Else
                    m_UpdateHash.Add("Ethnicity_Hispanic", m_iEthnicity_Hispanic)
                End If
                RaiseEvent Ethnicity_HispanicChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_NonHispanic As Integer
        Get
            Return m_iEthnicity_NonHispanic
        End Get
        Set(value As Integer)
            If m_iEthnicity_NonHispanic <> value Then
                m_iEthnicity_NonHispanic = value
                If m_UpdateHash.ContainsKey("Ethnicity_NonHispanic") Then
                    m_UpdateHash("Ethnicity_NonHispanic") = m_iEthnicity_NonHispanic
                Else
                    m_UpdateHash.Add("Ethnicity_NonHispanic", m_iEthnicity_NonHispanic)
                End If
                RaiseEvent Ethnicity_NonHispanicChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_Pacific As Integer
        Get
            Return m_iEthnicity_Pacific
        End Get
        Set(value As Integer)
            If m_iEthnicity_Pacific <> value Then
                m_iEthnicity_Pacific = value
                If m_UpdateHash.ContainsKey("Ethnicity_Pacific") Then
                    m_UpdateHash("Ethnicity_Pacific") = m_iEthnicity_Pacific
                Else
                    m_UpdateHash.Add("Ethnicity_Pacific", m_iEthnicity_Pacific)
                End If
                RaiseEvent Ethnicity_PacificChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_White As Integer
        Get
            Return m_iEthnicity_White
        End Get
        Set(value As Integer)
            If m_iEthnicity_White <> value Then
                m_iEthnicity_White = value
                If m_UpdateHash.ContainsKey("Ethnicity_White") Then
                    m_UpdateHash("Ethnicity_White") = m_iEthnicity_White
                Else
                    m_UpdateHash.Add("Ethnicity_White", m_iEthnicity_White)
                End If
                RaiseEvent Ethnicity_WhiteChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ethnicity_Unknown As Integer
        Get
            Return m_iEthnicity_Unknown
        End Get
        Set(value As Integer)
            If m_iEthnicity_Unknown <> value Then
                m_iEthnicity_Unknown = value
                If m_UpdateHash.ContainsKey("Ethnicity_Unknown") Then
                    m_UpdateHash("Ethnicity_Unknown") = m_iEthnicity_Unknown
                Else
                    m_UpdateHash.Add("Ethnicity_Unknown", m_iEthnicity_Unknown)
                End If
                RaiseEvent Ethnicity_UnknownChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' True after construction, after Clear, after Delete and after a Load that found no row. False
    ''' after a successful Load, Add or Update.
    ''' </summary>
    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ''' <summary>
    ''' True as soon as any setter has recorded a change since the last Load, Add, Update or Clear.
    ''' Update does nothing and returns False while this is False.
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count <> 0
        End Get
    End Property


#End Region

#Region " Public Methods "

    ''' <summary>
    ''' The change register is created here, so the object must be built through this constructor
    ''' before any setter runs; every setter writes to m_UpdateHash. The data client reference is
    ''' kept and shared with the copies that Update creates.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase)
        m_oDataClient = _oDataClient
        m_UpdateHash = New Hashtable
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Returns True only when a row with the given ID was found. Otherwise it returns False and
    ''' leaves the object cleared and marked new. Database errors are rethrown after the reader is
    ''' closed.
    ''' </summary>
    Public Function Load(ByVal _ID As Integer) As Boolean Implements IDatabaseObject.Load

        Dim bReturnValue As Boolean = False
        Dim strSQL As String
        Dim dr As IDataReader = Nothing

        Try
            ' Clearing first means a column that is NULL in the row keeps the 0 set here instead
            ' of a value left over from an earlier load.
            Clear()
            ' The ID is an Integer, so the concatenation inserts its decimal digits, for example
            ' "... WHERE ID = 42".
            strSQL = "SELECT * FROM [ConsumerDemographics] WHERE ID = " & _ID

            dr = m_oDataClient.ExecuteReader(strSQL)
            ' Only the first row is read. If nothing matches, the method skips every assignment
            ' and returns False.
            If dr.Read Then

                ' The key goes into the field directly because ID has no setter. Every other
                ' column is assigned through its property, which converts the column value to
                ' Integer implicitly.
                If Not IsDBNull(dr("ID")) Then m_iID = dr("ID")
                ' Because the setters run here, they fill m_UpdateHash and raise Changed events
                ' for each non-zero value. That is why the register is emptied once all columns
                ' are read.
                If Not IsDBNull(dr("ReportID")) Then ReportID = dr("ReportID")
                If Not IsDBNull(dr("PartConsumers_IndividualServices")) Then
                    PartConsumers_IndividualServices = dr("PartConsumers_IndividualServices")
                End If
                If Not IsDBNull(dr("PartConsumers_OtherConsumers")) Then
                    PartConsumers_OtherConsumers = dr("PartConsumers_OtherConsumers")
                End If
                If Not IsDBNull(dr("Gender_Male")) Then Gender_Male = dr("Gender_Male")
                If Not IsDBNull(dr("Gender_Female")) Then Gender_Female = dr("Gender_Female")
                If Not IsDBNull(dr("Gender_Unknown")) Then Gender_Unknown = dr("Gender_Unknown")
                If Not IsDBNull(dr("Age_Under5")) Then Age_Under5 = dr("Age_Under5")
                If Not IsDBNull(dr("Age_5to19")) Then Age_5to19 = dr("Age_5to19")
                If Not IsDBNull(dr("Age_20to24")) Then Age_20to24 = dr("Age_20to24")
                If Not IsDBNull(dr("Age_25to59")) Then Age_25to59 = dr("Age_25to59")
                If Not IsDBNull(dr("Age_60andUp")) Then Age_60andUp = dr("Age_60andUp")
                If Not IsDBNull(dr("Age_NotReported")) Then Age_NotReported = dr("Age_NotReported")
                If Not IsDBNull(dr("Disability_Cognitive")) Then
                    Disability_Cognitive = dr("Disability_Cognitive")
                End If
                If Not IsDBNull(dr("Disability_Mental")) Then Disability_Mental = dr("Disability_Mental")
                If Not IsDBNull(dr("Disability_Physical")) Then Disability_Physical = dr("Disability_Physical")
                If Not IsDBNull(dr("Disability_Hearing")) Then Disability_Hearing = dr("Disability_Hearing")
                If Not IsDBNull(dr("Disability_Vision")) Then Disability_Vision = dr("Disability_Vision")
                If Not IsDBNull(dr("Disability_Multiple")) Then
                    Disability_Multiple = dr("Disability_Multiple")
                End If
                If Not IsDBNull(dr("Disability_Other")) Then Disability_Other = dr("Disability_Other")
                If Not IsDBNull(dr("Disability_Unknown")) Then
                    Disability_Unknown = dr("Disability_Unknown")
                End If
                If Not IsDBNull(dr("Ethnicity_AfricanAmerican")) Then
                    Ethnicity_AfricanAmerican = dr("Ethnicity_AfricanAmerican")
                End If
                If Not IsDBNull(dr("Ethnicity_AmerIndian")) Then
                    Ethnicity_AmerIndian = dr("Ethnicity_AmerIndian")
                End If
                If Not IsDBNull(dr("Ethnicity_Asian")) Then Ethnicity_Asian = dr("Ethnicity_Asian")
                If Not IsDBNull(dr("Ethnicity_Hispanic")) Then
                    Ethnicity_Hispanic = dr("Ethnicity_Hispanic")
                End If
                If Not IsDBNull(dr("Ethnicity_Pacific")) Then Ethnicity_Pacific = dr("Ethnicity_Pacific")
                If Not IsDBNull(dr("Ethnicity_White")) Then Ethnicity_White = dr("Ethnicity_White")
                If Not IsDBNull(dr("Ethnicity_Unknown")) Then Ethnicity_Unknown = dr("Ethnicity_Unknown")

                ' Ethnicity_NonHispanic is read last, but the order does not affect the snapshot,
                ' which is taken only after every column is assigned.
                If Not IsDBNull(dr("Ethnicity_NonHispanic")) Then
                    Ethnicity_NonHispanic = dr("Ethnicity_NonHispanic")
                End If

                'Clear the changes register
                m_UpdateHash.Clear()
                ' This snapshot is taken after all fields are set, so it matches what a later
                ' reload of the same unchanged row produces in Update's check.
                m_OriginalHashCode = Me.ToString.GetHashCode()
                ' Only a successful read marks the object as existing. A failed lookup keeps the
                ' True set by Clear.
                m_bIsNew = False

                bReturnValue = True
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether the read succeeded, found nothing or threw. The
            ' IsClosed test avoids closing it twice.
            If Not dr Is Nothing AndAlso dr.IsClosed = False Then
                dr.Close()
            End If
            dr = Nothing
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' The text serves both as readable output and as the input to GetHashCode. Any field that is
    ''' left out would be invisible to Update's concurrency check.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

        ' The fixed header line is part of the hashed text but is the same for every instance, so
        ' it never affects a comparison.
        Dim strLog As New System.Text.StringBuilder("GARVADOR.Core::cDemographics" & Environment.NewLine)

        ' ID is included, so two rows with equal counts but different keys still hash differently.
        strLog.Append("ID: " & ID & Environment.NewLine)
        strLog.Append("ReportID: " & ReportID & Environment.NewLine)
        strLog.Append(
            "PartConsumers_IndividualServices: " & PartConsumers_IndividualServices & Environment.NewLine)
        strLog.Append("PartConsumers_OtherConsumers: " & PartConsumers_OtherConsumers & Environment.NewLine)
        strLog.Append("Gender_Male: " & Gender_Male & Environment.NewLine)
        strLog.Append("Gender_Female: " & Gender_Female & Environment.NewLine)
        strLog.Append("Gender_Unknown: " & Gender_Unknown & Environment.NewLine)
        strLog.Append("Age_Under5: " & Age_Under5 & Environment.NewLine)
        strLog.Append("Age_5to19: " & Age_5to19 & Environment.NewLine)
        strLog.Append("Age_20to24: " & Age_20to24 & Environment.NewLine)
        strLog.Append("Age_25to59: " & Age_25to59 & Environment.NewLine)
        strLog.Append("Age_60andUp: " & Age_60andUp & Environment.NewLine)
        strLog.Append("Age_NotReported: " & Age_NotReported & Environment.NewLine)
        strLog.Append("Disability_Cognitive: " & Disability_Cognitive & Environment.NewLine)
        strLog.Append("Disability_Mental: " & Disability_Mental & Environment.NewLine)
        strLog.Append("Disability_Physical: " & Disability_Physical & Environment.NewLine)
        strLog.Append("Disability_Hearing: " & Disability_Hearing & Environment.NewLine)
        strLog.Append("Disability_Vision: " & Disability_Vision & Environment.NewLine)
        strLog.Append("Disability_Multiple: " & Disability_Multiple & Environment.NewLine)
        strLog.Append("Disability_Other: " & Disability_Other & Environment.NewLine)
        strLog.Append("Disability_Unknown: " & Disability_Unknown & Environment.NewLine)
        strLog.Append("Ethnicity_AfricanAmerican: " & Ethnicity_AfricanAmerican & Environment.NewLine)
        strLog.Append("Ethnicity_AmerIndian: " & Ethnicity_AmerIndian & Environment.NewLine)
        strLog.Append("Ethnicity_Asian: " & Ethnicity_Asian & Environment.NewLine)
        strLog.Append("Ethnicity_Hispanic: " & Ethnicity_Hispanic & Environment.NewLine)
        strLog.Append("Ethnicity_Pacific: " & Ethnicity_Pacific & Environment.NewLine)
        strLog.Append("Ethnicity_White: " & Ethnicity_White & Environment.NewLine)
        strLog.Append("Ethnicity_Unknown: " & Ethnicity_Unknown & Environment.NewLine)
        ' Ethnicity_NonHispanic comes last here, matching the order used in Load.
        strLog.Append("Ethnicity_NonHispanic: " & Ethnicity_NonHispanic & Environment.NewLine)

        Return strLog.ToString

    End Function


    ''' <summary>
    ''' Fields are written directly rather than through the setters, so no Changed events fire and
    ''' nothing is recorded as a change. The object ends up with HasChanges False, IsNew True and
    ''' every count at zero.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear

        If m_UpdateHash.Count > 0 Then m_UpdateHash.Clear()

        ' Resetting the snapshot means an object that is cleared and then changed has no loaded
        ' state to compare against.
        m_OriginalHashCode = 0

        ' Assigning Nothing to an Integer stores 0.
        m_iID = Nothing
        m_iReportID = Nothing
        m_iPartConsumers_IndividualServices = Nothing
        m_iPartConsumers_OtherConsumers = Nothing
        m_iGender_Male = Nothing
        m_iGender_Female = Nothing
        m_iGender_Unknown = Nothing
        m_iAge_Under5 = Nothing
        m_iAge_5to19 = Nothing
        m_iAge_20to24 = Nothing
        m_iAge_25to59 = Nothing
        m_iAge_60andUp = Nothing
        m_iAge_NotReported = Nothing
        m_iDisability_Cognitive = Nothing
        m_iDisability_Mental = Nothing
        m_iDisability_Physical = Nothing
        m_iDisability_Hearing = Nothing
        m_iDisability_Vision = Nothing
        m_iDisability_Multiple = Nothing
        m_iDisability_Other = Nothing
        m_iDisability_Unknown = Nothing
        m_iEthnicity_AfricanAmerican = Nothing
        m_iEthnicity_AmerIndian = Nothing
        m_iEthnicity_Asian = Nothing
        m_iEthnicity_Hispanic = Nothing
        m_iEthnicity_Pacific = Nothing
        m_iEthnicity_White = Nothing
        m_iEthnicity_Unknown = Nothing
        m_iEthnicity_NonHispanic = Nothing

        m_bIsNew = True

    End Sub

    ''' <summary>
    ''' Returns False without touching the database when nothing has changed. Otherwise it writes
    ''' only the recorded columns and returns True. It throws UnderlyingDataHasChangedException when
    ''' the stored row no longer matches the snapshot, and in that case the local changes are left
    ''' in m_UpdateHash.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim bReturnValue As Boolean = False

        If Me.HasChanges = True Then
            If CheckForDifferences Then
                ' The copy uses the same data client, so it reads through the same connection
                ' settings as this object.
                Dim objCurrentVersion As New clsMIDemographics(m_oDataClient)
                objCurrentVersion.Load(ID)
                ' Example: this object was loaded with Gender_Male 3, and the row now holds 4. The
                ' copy's ToString then differs in that line, the codes differ, and the update is
                ' refused before any SQL is sent.
                If objCurrentVersion.GetHashCode <> m_OriginalHashCode Then
                    Throw New UnderlyingDataHasChangedException
                End If
            End If
            Try
                Dim strSQL As String
                ' Hashtable enumeration order is not defined, so the SET clauses can come out in
                ' any order. That is harmless because each column appears once.
                Dim updateEnum As IDictionaryEnumerator = m_UpdateHash.GetEnumerator

                strSQL = "UPDATE [ConsumerDemographics] SET "

                Do While updateEnum.MoveNext
                    ' Integer values take this branch and are written as bare numbers, such as
                    ' "Gender_Male = 3, ".
                    If IsNumeric(updateEnum.Value) Then
                        strSQL &= updateEnum.Key & " = " & updateEnum.Value & ", "
                    ElseIf IsDate(updateEnum.Value) Then
                        If updateEnum.Value = Nothing OrElse updateEnum.Value = Date.MinValue Then
                            strSQL &= updateEnum.Key & " = null" & ", "
                        Else
                            strSQL &= updateEnum.Key & " = " & m_oDataClient.FormatDate(updateEnum.Value) & ", "
                        End If
                    Else
                        If (updateEnum.Key = "Notes" AndAlso updateEnum.Value = "") OrElse _
                            (TypeOf updateEnum.Value Is String AndAlso DirectCast(updateEnum.Value, System.String) = String.Empty) Then
                            strSQL &= updateEnum.Key & " = null" & ", "
                        Else
                            strSQL &= updateEnum.Key & " = " & CDataClientBase.Quote(updateEnum.Value) & ", "
                        End If
                    End If
                Loop

                ' HasChanges guaranteed at least one entry, so the text always ends with ", ", and
                ' removing two characters leaves a well-formed list. With two changes it reads
                ' "UPDATE [ConsumerDemographics] SET Gender_Male = 3, Age_Under5 = 1".
                strSQL = strSQL.Remove(strSQL.Length - 2, 2)

                ' The row is chosen by the key held in m_iID, which Load or Add set.
                strSQL &= " WHERE ID=" & m_iID

                m_oDataClient.ExecuteNonQuery(strSQL)

                'Clear the changes register
                m_UpdateHash.Clear()
                ' The new snapshot reflects the values just written, so a later Update compares
                ' against this state rather than the one originally loaded.
                m_OriginalHashCode = Me.ToString.GetHashCode()
                m_bIsNew = False

                bReturnValue = True

            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Removes the row with the current key and returns True, and rethrows any database error.
    ''' Field values, the key and the change register are left as they were.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim bReturnValue As Boolean = False
        Dim strSQL As String

        Try
            strSQL = "DELETE FROM [ConsumerDemographics] WHERE ID = " & m_iID
            m_oDataClient.ExecuteNonQuery(strSQL)

            ' Marking the object new after the delete lets IsNew report that no row backs it.
            ' Calling Add afterwards would insert the current values again as a new row with a new
            ' key.
            m_bIsNew = True

            bReturnValue = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Inserts the current values as a new row whatever IsNew says, so calling it twice creates two
    ''' rows. On success the key returned by the insert replaces m_iID.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim bReturnValue As Boolean = False
        Dim strSQL As String

        Try
            ' The column list names 28 columns, ID excluded. Their order must match the value list
            ' built below, one for one.
            strSQL = "INSERT INTO [ConsumerDemographics] " _
                     & "(ReportID, PartConsumers_IndividualServices, PartConsumers_OtherConsumers, " _
                     & "Gender_Male, Gender_Female, Gender_Unknown, Age_Under5, Age_5to19, Age_20to24, " _
                     & "Age_25to59, Age_60andUp, Age_NotReported, Disability_Cognitive, Disability_Mental, " _
                     & "Disability_Physical, Disability_Hearing, Disability_Vision, Disability_Multiple, " _
                     & "Disability_Other, Disability_Unknown, Ethnicity_AfricanAmerican, Ethnicity_AmerIndian, " _
                     & "Ethnicity_Asian, Ethnicity_Hispanic, Ethnicity_Pacific, Ethnicity_White, " _
                     & "Ethnicity_Unknown, Ethnicity_NonHispanic, "
            ' Strips the trailing ", " left by the last column name before the list is closed.
            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            ' IIf turns each zero count into the SQL literal Null. For example, Gender_Male 5 and
            ' Gender_Female 0 give "5, Null". Load later reads that Null back as 0.
            strSQL = strSQL & (") VALUES (" _
                               & IIf(m_iReportID <> Nothing, m_iReportID, "Null") & ", " _
                               & IIf(m_iPartConsumers_IndividualServices <> Nothing, m_iPartConsumers_IndividualServices, "Null") & ", " _
                               & IIf(m_iPartConsumers_OtherConsumers <> Nothing, m_iPartConsumers_OtherConsumers, "Null") & ", " _
                               & IIf(m_iGender_Male <> Nothing, m_iGender_Male, "Null") & ", " _
                               & IIf(m_iGender_Female <> Nothing, m_iGender_Female, "Null") & ", " _
                               & IIf(m_iGender_Unknown <> Nothing, m_iGender_Unknown, "Null") & ", " _
                               & IIf(m_iAge_Under5 <> Nothing, m_iAge_Under5, "Null") & ", " _
                               & IIf(m_iAge_5to19 <> Nothing, m_iAge_5to19, "Null") & ", " _
                               & IIf(m_iAge_20to24 <> Nothing, m_iAge_20to24, "Null") & ", " _
                               & IIf(m_iAge_25to59 <> Nothing, m_iAge_25to59, "Null") & ", " _
                               & IIf(m_iAge_60andUp <> Nothing, m_iAge_60andUp, "Null") & ", " _
                               & IIf(m_iAge_NotReported <> Nothing, m_iAge_NotReported, "Null") & ", " _
                               & IIf(m_iDisability_Cognitive <> Nothing, m_iDisability_Cognitive, "Null") & ", " _
                               & IIf(m_iDisability_Mental <> Nothing, m_iDisability_Mental, "Null") & ", " _
                               & IIf(m_iDisability_Physical <> Nothing, m_iDisability_Physical, "Null") & ", " _
                               & IIf(m_iDisability_Hearing <> Nothing, m_iDisability_Hearing, "Null") & ", " _
                               & IIf(m_iDisability_Vision <> Nothing, m_iDisability_Vision, "Null") & ", " _
                               & IIf(m_iDisability_Multiple <> Nothing, m_iDisability_Multiple, "Null") & ", " _
                               & IIf(m_iDisability_Other <> Nothing, m_iDisability_Other, "Null") & ", " _
                               & IIf(m_iDisability_Unknown <> Nothing, m_iDisability_Unknown, "Null") & ", " _
                               & IIf(m_iEthnicity_AfricanAmerican <> Nothing, m_iEthnicity_AfricanAmerican, "Null") & ", " _
                               & IIf(m_iEthnicity_AmerIndian <> Nothing, m_iEthnicity_AmerIndian, "Null") & ", " _
                               & IIf(m_iEthnicity_Asian <> Nothing, m_iEthnicity_Asian, "Null") & ", " _
                               & IIf(m_iEthnicity_Hispanic <> Nothing, m_iEthnicity_Hispanic, "Null") & ", " _
                               & IIf(m_iEthnicity_Pacific <> Nothing, m_iEthnicity_Pacific, "Null") & ", " _
                               & IIf(m_iEthnicity_White <> Nothing, m_iEthnicity_White, "Null") & ", " _
                               & IIf(m_iEthnicity_Unknown <> Nothing, m_iEthnicity_Unknown, "Null") & ", " _
                               & IIf(m_iEthnicity_NonHispanic <> Nothing, m_iEthnicity_NonHispanic, "Null") & ", " _
                               & "")
            ' Removes the ", " after the last value so that the closing parenthesis follows a
            ' value directly.
            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            strSQL = strSQL & ")"

            ' The new row's ID is read back with the insert, so another client's new row is
            ' never taken for it. Update and Delete then use this ID.
            m_iID = m_oDataClient.ExecuteInsert(strSQL)

            'Clear the changes register
            m_bIsNew = False
            ' The register is emptied because the insert already wrote every value, including
            ' those the setters had recorded.
            m_UpdateHash.Clear()
            ' The snapshot is taken after m_iID receives the new key, so it equals what Load would
            ' produce for this row and a following Update's check passes.
            m_OriginalHashCode = Me.ToString.GetHashCode()

            bReturnValue = True

        Catch ex As Exception
            Throw ex
        End Try

        Return bReturnValue

    End Function

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Supplied by the constructor and used for every query. The copy created inside Update shares
    ''' the same reference.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps column names to pending Integer values. Its entry count drives HasChanges, and Load,
    ''' Add and Update empty it once their work is done.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' Backing field for IsNew. Only the constructor, Clear, Load, Add, Update and Delete change
    ''' it.
    ''' </summary>
    Private m_bIsNew As Boolean

#End Region

End Class
