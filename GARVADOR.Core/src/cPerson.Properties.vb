' Exposes the stored fields of a person record as properties that track their own changes, plus a
' few read-only values that are looked up or computed on demand. Every settable property except
' Age follows one pattern: compare the incoming value with its backing field, and only when they
' differ, assign the field, write the new value into m_UpdateHash under the property's name, and
' raise that property's Changed event. m_UpdateHash is therefore the shared state that collects
' the latest value of each property changed through a setter, with one entry per name.
' CityStateZip, County, StateCode and ContactType keep no state of their own. Each read runs a
' scalar query through m_oDataClient using the current ID fields, so they follow ID changes at
' once but cost one database round trip per read. Age is derived from DOB in both directions, and
' its setter writes through DOB so that the change is tracked and signalled there.
#Region " Imports "

Imports System.Data.SqlClient
Imports fenvibex.GARVADOR.Data
Imports fenvibex.DataTools


#End Region

#Region " Namespace GARVADOR.Core "

#Region " Class cPerson "

Partial Public Class cPerson
    Implements fenvibex.DataTools.IDatabaseObject

#Region "Standard object properties"

    ''' <summary>
    ''' Holds the street address line. As with every tracked setter below, assigning the value the
    ''' property already holds does nothing: it touches neither the hash nor the event.
    ''' </summary>
    Public Property Address() As [String]
        Get
            Return m_sAddress
        End Get
        Set(ByVal Value As [String])
            ' VB string = treats Nothing and an empty string as equal, so assigning Nothing over
            ' "" (or the reverse) counts as no change and leaves the field and the hash untouched.
            If Not (m_sAddress = Value) Then
                m_sAddress = Value
                ' Checking first keeps exactly one entry per property. Setting Address to "A" and
                ' later to "B" leaves a single "Address" entry holding "B" rather than adding a
                ' second key.
                If m_UpdateHash.ContainsKey("Address") Then
                    m_UpdateHash("Address") = m_sAddress
                Else
                    m_UpdateHash.Add("Address", m_sAddress)
                End If
                ' Raised only after both the field and the hash are updated, so a handler that
                ' reads Address or inspects the hash already sees the new value.
                RaiseEvent AddressChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Address2() As [String]
        Get
            Return m_sAddress2
        End Get
        Set(ByVal Value As [String])
            If Not (m_sAddress2 = Value) Then
                m_sAddress2 = Value
                ' Keys are literal strings matching the property name; a mistyped key would still
                ' compile and would record the value under that wrong name.
                If m_UpdateHash.ContainsKey("Address2") Then
                    m_UpdateHash("Address2") = m_sAddress2
                Else
                    m_UpdateHash.Add("Address2", m_sAddress2)
                End If
                RaiseEvent Address2Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property City() As [String]
        Get
            Return m_sCity
        End Get
        Set(ByVal Value As [String])
            If Not (m_sCity = Value) Then
                m_sCity = Value
                If m_UpdateHash.ContainsKey("City") Then
                    m_UpdateHash("City") = m_sCity
                Else
                    m_UpdateHash.Add("City", m_sCity)
                End If
                RaiseEvent CityChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A StateID of 0, or any other number, is passed unchanged into the lookup in CityStateZip; no
    ''' check is made that the ID exists.
    ''' </summary>
    Public Property StateID() As [Int32]
        Get
            Return m_iStateID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iStateID = Value) Then
                m_iStateID = Value
                If m_UpdateHash.ContainsKey("StateID") Then
                    m_UpdateHash("StateID") = m_iStateID
                Else
                    m_UpdateHash.Add("StateID", m_iStateID)
                End If
                ' Only StateIDChanged is raised, so nothing signals that CityStateZip, which
                ' depends on StateID, now reads differently.
                RaiseEvent StateIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The stored value keeps whatever spacing was assigned; trimming happens only when
    ''' CityStateZip reads it.
    ''' </summary>
    Public Property ZipCode() As [String]
        Get
            Return m_sZipCode
        End Get
        Set(ByVal Value As [String])
            If Not (m_sZipCode = Value) Then
                m_sZipCode = Value
                If m_UpdateHash.ContainsKey("ZipCode") Then
                    m_UpdateHash("ZipCode") = m_sZipCode
                Else
                    m_UpdateHash.Add("ZipCode", m_sZipCode)
                End If
                RaiseEvent ZipCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' CityStateZip uses this only as a suffix after ZipCode; on its own it never appears there.
    ''' </summary>
    Public Property Zip9() As [String]
        Get
            Return m_sZip9
        End Get
        Set(ByVal Value As [String])
            If Not (m_sZip9 = Value) Then
                m_sZip9 = Value
                If m_UpdateHash.ContainsKey("Zip9") Then
                    m_UpdateHash("Zip9") = m_sZip9
                Else
                    m_UpdateHash.Add("Zip9", m_sZip9)
                End If
                RaiseEvent Zip9Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds "City, ST  Zip-Zip9" from the current fields and a state lookup, leaving out blank
    ''' parts. For City " Town ", StateCode "XX", ZipCode "12345" and Zip9 "6789" the result is
    ''' "Town, XX  12345-6789". With no state and no zip it is just "Town". With a blank City but a
    ''' state present, it starts with ", ".
    ''' </summary>
    Public ReadOnly Property CityStateZip() As [String]
        Get
            Dim sCityStateZip As String = String.Empty

            ' In VB, City = Nothing is also true for an empty string, and the Trim length test
            ' additionally treats a whitespace-only City as blank.
            If Not (City = Nothing) AndAlso City.Trim.Length > 0 Then
                sCityStateZip = City.Trim
            End If

            Dim sState As String = String.Empty

            ' {0:#0} renders the integer with at least one digit and no grouping, e.g. 7 becomes
            ' "7" and 0 becomes "0", so the query always ends in a bare number.
            Dim oState As Object = m_oDataClient.ExecuteScalar([String].Format("select StateCode from States where StateID = {0:#0}", StateID))
            ' A DBNull StateCode is treated as no state; any other result is converted with
            ' Convert.ToString.
            If Not IsDBNull(oState) Then
                sState = Convert.ToString(oState)
            End If

            ' The comma is added when either a state or a zip will follow, so a City-only value
            ' gets no trailing comma.
            If (Not (sState = Nothing) AndAlso sState.Trim.Length > 0) OrElse (Not (ZipCode = Nothing) AndAlso ZipCode.Trim.Length > 0) Then
                sCityStateZip += ", "
                If Not (sState = Nothing) AndAlso sState.Trim.Length > 0 Then
                    sCityStateZip += sState.Trim
                End If

                If Not (ZipCode = Nothing) AndAlso ZipCode.Trim.Length > 0 Then
                    ' Two spaces separate the state from the zip. With no state, the text after
                    ' the city reads ",  12345".
                    sCityStateZip += "  " + ZipCode.Trim
                    ' Zip9 is tested and appended without trimming, and only when a ZipCode was
                    ' written, so a Zip9 without a ZipCode is dropped.
                    If Not (Zip9 = Nothing) AndAlso Zip9.Length > 0 Then
                        sCityStateZip += "-" + Zip9
                    End If
                End If
            End If

            Return sCityStateZip
        End Get
    End Property

    Public Property CountyID() As [Int32]
        Get
            Return m_iCountyID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iCountyID = Value) Then
                m_iCountyID = Value
                If m_UpdateHash.ContainsKey("CountyID") Then
                    m_UpdateHash("CountyID") = m_iCountyID
                Else
                    m_UpdateHash.Add("CountyID", m_iCountyID)
                End If
                ' Only CountyIDChanged is raised, so listeners get no separate notice that County
                ' and StateCode, both looked up from CountyID, now return different values.
                RaiseEvent CountyIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks up the county name for the current CountyID on every read; a DBNull name yields an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property County() As [String]
        Get
            Dim sCounty As String = String.Empty

            Dim oCounty As Object = m_oDataClient.ExecuteScalar([String].Format("select County from Counties where CountyID = {0:#0}", CountyID))
            If Not IsDBNull(oCounty) Then
                sCounty = Convert.ToString(oCounty)
            End If

            Return sCounty
        End Get
    End Property

    ''' <summary>
    ''' Derives the state code through the county's own StateID by a join, not from this record's
    ''' StateID, so it can differ from the state shown in CityStateZip when the two IDs disagree.
    ''' </summary>
    Public ReadOnly Property StateCode() As [String]
        Get
            Dim sState As String = String.Empty

            Dim oState As Object = m_oDataClient.ExecuteScalar([String].Format("SELECT States.StateCode FROM Counties INNER JOIN States ON Counties.StateID = States.StateID where CountyID = {0:#0}", CountyID))
            If Not IsDBNull(oState) Then
                sState = Convert.ToString(oState)
            End If

            Return sState
        End Get
    End Property

    ''' <summary>
    ''' Boolean flags compare with =, so only a real flip between True and False is recorded in the
    ''' hash and signalled.
    ''' </summary>
    Public Property EZFlag() As [Boolean]
        Get
            Return m_bEZFlag
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bEZFlag = Value) Then
                m_bEZFlag = Value
                If m_UpdateHash.ContainsKey("EZFlag") Then
                    m_UpdateHash("EZFlag") = m_bEZFlag
                Else
                    m_UpdateHash.Add("EZFlag", m_bEZFlag)
                End If
                RaiseEvent EZFlagChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property [ADP]() As [Boolean]
        Get
            Return m_bADP
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bADP = Value) Then
                m_bADP = Value
                If m_UpdateHash.ContainsKey("ADP") Then
                    m_UpdateHash("ADP") = m_bADP
                Else
                    m_UpdateHash.Add("ADP", m_bADP)
                End If
                RaiseEvent ADPChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property WorkPhone() As [String]
        Get
            Return m_sWorkPhone
        End Get
        Set(ByVal Value As [String])
            If Not (m_sWorkPhone = Value) Then
                m_sWorkPhone = Value
                If m_UpdateHash.ContainsKey("WorkPhone") Then
                    m_UpdateHash("WorkPhone") = m_sWorkPhone
                Else
                    m_UpdateHash.Add("WorkPhone", m_sWorkPhone)
                End If
                RaiseEvent WorkPhoneChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Extension() As [String]
        Get
            Return m_sExtension
        End Get
        Set(ByVal Value As [String])
            If Not (m_sExtension = Value) Then
                m_sExtension = Value
                If m_UpdateHash.ContainsKey("Extension") Then
                    m_UpdateHash("Extension") = m_sExtension
                Else
                    m_UpdateHash.Add("Extension", m_sExtension)
                End If
                RaiseEvent ExtensionChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property TTY() As [String]
        Get
            Return m_sTTY
        End Get
        Set(ByVal Value As [String])
            If Not (m_sTTY = Value) Then
                m_sTTY = Value
                If m_UpdateHash.ContainsKey("TTY") Then
                    m_UpdateHash("TTY") = m_sTTY
                Else
                    m_UpdateHash.Add("TTY", m_sTTY)
                End If
                RaiseEvent TTYChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Fax() As [String]
        Get
            Return m_sFax
        End Get
        Set(ByVal Value As [String])
            If Not (m_sFax = Value) Then
                m_sFax = Value
                If m_UpdateHash.ContainsKey("Fax") Then
                    m_UpdateHash("Fax") = m_sFax
                Else
                    m_UpdateHash.Add("Fax", m_sFax)
                End If
                RaiseEvent FaxChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property CellPhone() As [String]
        Get
            Return m_sCellPhone
        End Get
        Set(ByVal Value As [String])
            If Not (m_sCellPhone = Value) Then
                m_sCellPhone = Value
                If m_UpdateHash.ContainsKey("CellPhone") Then
                    m_UpdateHash("CellPhone") = m_sCellPhone
                Else
                    m_UpdateHash.Add("CellPhone", m_sCellPhone)
                End If
                RaiseEvent CellPhoneChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property HomePhone() As [String]
        Get
            Return m_sHomePhone
        End Get
        Set(ByVal Value As [String])
            If Not (m_sHomePhone = Value) Then
                m_sHomePhone = Value
                If m_UpdateHash.ContainsKey("HomePhone") Then
                    m_UpdateHash("HomePhone") = m_sHomePhone
                Else
                    m_UpdateHash.Add("HomePhone", m_sHomePhone)
                End If
                RaiseEvent HomePhoneChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Email() As [String]
        Get
            Return m_sEmail
        End Get
        Set(ByVal Value As [String])
            If Not (m_sEmail = Value) Then
                m_sEmail = Value
                If m_UpdateHash.ContainsKey("Email") Then
                    m_UpdateHash("Email") = m_sEmail
                Else
                    m_UpdateHash.Add("Email", m_sEmail)
                End If
                RaiseEvent EmailChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept as text, so the comparison and the hash entry use the exact string given, with no
    ''' formatting applied.
    ''' </summary>
    Public Property SSN() As [String]
        Get
            Return m_sSSN
        End Get
        Set(ByVal Value As [String])
            If Not (m_sSSN = Value) Then
                m_sSSN = Value
                If m_UpdateHash.ContainsKey("SSN") Then
                    m_UpdateHash("SSN") = m_sSSN
                Else
                    m_UpdateHash.Add("SSN", m_sSSN)
                End If
                RaiseEvent SSNChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Age is computed from this value, and the Age setter writes through this property rather than
    ''' through the field.
    ''' </summary>
    Public Property DOB() As [DateTime]
        Get
            Return m_dDOB
        End Get
        Set(ByVal Value As [DateTime])
            If Not (m_dDOB = Value) Then
                m_dDOB = Value
                If m_UpdateHash.ContainsKey("DOB") Then
                    m_UpdateHash("DOB") = m_dDOB
                Else
                    m_UpdateHash.Add("DOB", m_dDOB)
                End If
                RaiseEvent DOBChanged(Me, New EventArgs)
                ' Age has no backing field, so its change is announced here alongside DOBChanged
                ' whenever DOB actually changes.
                RaiseEvent AgeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed from DOB on each read; setting it replaces DOB with an estimate.
    ''' </summary>
    Public Property Age() As Integer
        Get
            ' Comparing with Nothing tests for the default DateTime value, which is treated as "no
            ' date" and gives an age of 0.
            If Not (DOB = Nothing) Then
                ' Subtracts the birth year from the current year, then takes off one if this
                ' year's birthday has not yet come, meaning a later month, or the same month with
                ' a later day. E.g. born month 5 day 20, read 30 years later on month 5 day 19,
                ' gives 30 - 1 = 29; on day 20 it gives 30. IIf returns Object, so the result
                ' relies on late-bound arithmetic and conversion to Integer.
                Return DateTime.Now.Year - DOB.Year - IIf(DOB.Month > DateTime.Now.Month, 1, IIf(DOB.Month = DateTime.Now.Month, IIf(DOB.Day > DateTime.Now.Day, 1, 0), 0))
            Else : Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Zero is ignored, so setting Age to 0 never clears or changes DOB.
            If Not Value = 0 Then
                ' Sets DOB to January 1 of the current year minus Value, so reading Age afterwards
                ' returns Value; e.g. 40 gives a birth date on January 1, 40 years back. A Value
                ' that moves the year below 1 or above 9999 makes the Date constructor throw.
                DOB = New Date(DateTime.Now.Year - Value, 1, 1)
                ' Marks the date as approximate. This flag is set even when DOB already held that
                ' exact January 1 and so recorded no change.
                EstimatedDOB = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored as a plain integer with no range check; any Int32 is accepted, stored and tracked.
    ''' </summary>
    Public Property Gender() As [Int32]
        Get
            Return m_iGender
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iGender = Value) Then
                m_iGender = Value
                If m_UpdateHash.ContainsKey("Gender") Then
                    m_UpdateHash("Gender") = m_iGender
                Else
                    m_UpdateHash.Add("Gender", m_iGender)
                End If
                RaiseEvent GenderChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property OrganizationID() As [Int32]
        Get
            Return m_iOrganizationID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iOrganizationID = Value) Then
                m_iOrganizationID = Value
                If m_UpdateHash.ContainsKey("OrganizationID") Then
                    m_UpdateHash("OrganizationID") = m_iOrganizationID
                Else
                    m_UpdateHash.Add("OrganizationID", m_iOrganizationID)
                End If
                RaiseEvent OrganizationIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property PositionID() As [Int32]
        Get
            Return m_iPositionID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iPositionID = Value) Then
                m_iPositionID = Value
                If m_UpdateHash.ContainsKey("PositionID") Then
                    m_UpdateHash("PositionID") = m_iPositionID
                Else
                    m_UpdateHash.Add("PositionID", m_iPositionID)
                End If
                RaiseEvent PositionIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property ContactID() As [Int32]
        Get
            Return m_iContactID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iContactID = Value) Then
                m_iContactID = Value
                If m_UpdateHash.ContainsKey("ContactID") Then
                    m_UpdateHash("ContactID") = m_iContactID
                Else
                    m_UpdateHash.Add("ContactID", m_iContactID)
                End If
                RaiseEvent ContactIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks up the description for the current ContactID on every read; a DBNull description
    ''' yields an empty string.
    ''' </summary>
    Public ReadOnly Property ContactType() As [String]
        Get
            Dim sContactType As String = String.Empty
            ' The brackets are required because the table name contains a space; [Description] is
            ' bracketed in the same way.
            Dim oContactType As Object = m_oDataClient.ExecuteScalar([String].Format("SELECT [Description] FROM [Contact Codes] where ContactID = {0:#0}", ContactID))
            If Not IsDBNull(oContactType) Then
                sContactType = Convert.ToString(oContactType)
            End If
            Return sContactType
        End Get
    End Property

    Public Property DisabilityID() As [Int32]
        Get
            Return m_iDisabilityID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iDisabilityID = Value) Then
                m_iDisabilityID = Value
                If m_UpdateHash.ContainsKey("DisabilityID") Then
                    m_UpdateHash("DisabilityID") = m_iDisabilityID
                Else
                    m_UpdateHash.Add("DisabilityID", m_iDisabilityID)
                End If
                RaiseEvent DisabilityIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Severe() As [Boolean]
        Get
            Return m_bSevere
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bSevere = Value) Then
                m_bSevere = Value
                If m_UpdateHash.ContainsKey("Severe") Then
                    m_UpdateHash("Severe") = m_bSevere
                Else
                    m_UpdateHash.Add("Severe", m_bSevere)
                End If
                RaiseEvent SevereChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Constants.EthnicCodes while the value itself lives in m_iEthnicID.
    ''' </summary>
    Public Property EthnicID() As Constants.EthnicCodes
        Get
            ' CType on an enum does no validation, so a stored number with no matching member is
            ' returned as that raw enum value.
            Return CType(m_iEthnicID, Constants.EthnicCodes)
        End Get
        Set(ByVal Value As Constants.EthnicCodes)
            If Not (m_iEthnicID = Value) Then
                m_iEthnicID = Value
                If m_UpdateHash.ContainsKey("EthnicID") Then
                    ' The hash receives the backing field rather than the enum-typed Value.
                    m_UpdateHash("EthnicID") = m_iEthnicID
                Else
                    m_UpdateHash.Add("EthnicID", m_iEthnicID)
                End If
                RaiseEvent EthnicIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Hispanic() As [Boolean]
        Get
            Return m_bHispanic
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bHispanic = Value) Then
                m_bHispanic = Value
                If m_UpdateHash.ContainsKey("Hispanic") Then
                    m_UpdateHash("Hispanic") = m_bHispanic
                Else
                    m_UpdateHash.Add("Hispanic", m_bHispanic)
                End If
                RaiseEvent HispanicChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property CommFormatID() As [Int32]
        Get
            Return m_iCommFormatID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iCommFormatID = Value) Then
                m_iCommFormatID = Value
                If m_UpdateHash.ContainsKey("CommFormatID") Then
                    m_UpdateHash("CommFormatID") = m_iCommFormatID
                Else
                    m_UpdateHash.Add("CommFormatID", m_iCommFormatID)
                End If
                RaiseEvent CommFormatIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Veteran() As [Boolean]
        Get
            Return m_bVeteran
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bVeteran = Value) Then
                m_bVeteran = Value
                If m_UpdateHash.ContainsKey("Veteran") Then
                    m_UpdateHash("Veteran") = m_bVeteran
                Else
                    m_UpdateHash.Add("Veteran", m_bVeteran)
                End If
                RaiseEvent VeteranChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Voter() As [Boolean]
        Get
            Return m_bVoter
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bVoter = Value) Then
                m_bVoter = Value
                If m_UpdateHash.ContainsKey("Voter") Then
                    m_UpdateHash("Voter") = m_bVoter
                Else
                    m_UpdateHash.Add("Voter", m_bVoter)
                End If
                RaiseEvent VoterChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Free text is tracked as a whole: any edit, even to whitespace, replaces the entire hash
    ''' entry with the new text.
    ''' </summary>
    Public Property Notes() As [String]
        Get
            Return m_sNotes
        End Get
        Set(ByVal Value As [String])
            If Not (m_sNotes = Value) Then
                m_sNotes = Value
                If m_UpdateHash.ContainsKey("Notes") Then
                    m_UpdateHash("Notes") = m_sNotes
                Else
                    m_UpdateHash.Add("Notes", m_sNotes)
                End If
                RaiseEvent NotesChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The hash key follows the property name "FNCode", not the spelling of the backing field.
    ''' </summary>
    Public Property FNCode() As [String]
        Get
            Return m_sFNCODE
        End Get
        Set(ByVal Value As [String])
            If Not (m_sFNCODE = Value) Then
                m_sFNCODE = Value
                If m_UpdateHash.ContainsKey("FNCode") Then
                    m_UpdateHash("FNCode") = m_sFNCODE
                Else
                    m_UpdateHash.Add("FNCode", m_sFNCODE)
                End If
                RaiseEvent FNCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property EmployedFlag() As [Boolean]
        Get
            Return m_bEmployedFlag
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bEmployedFlag = Value) Then
                m_bEmployedFlag = Value
                If m_UpdateHash.ContainsKey("EmployedFlag") Then
                    m_UpdateHash("EmployedFlag") = m_bEmployedFlag
                Else
                    m_UpdateHash.Add("EmployedFlag", m_bEmployedFlag)
                End If
                RaiseEvent EmployedFlagChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the other ID properties, no check is made that the ID refers to an existing row; the
    ''' value is only compared, stored and tracked.
    ''' </summary>
    Public Property UserID() As [Int32]
        Get
            Return m_iUserID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iUserID = Value) Then
                m_iUserID = Value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash("UserID") = m_iUserID
                Else
                    m_UpdateHash.Add("UserID", m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property SiteID() As [Int32]
        Get
            Return m_iSiteID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iSiteID = Value) Then
                m_iSiteID = Value
                If m_UpdateHash.ContainsKey("SiteID") Then
                    m_UpdateHash("SiteID") = m_iSiteID
                Else
                    m_UpdateHash.Add("SiteID", m_iSiteID)
                End If
                RaiseEvent SiteIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property ILPCheck() As [Boolean]
        Get
            Return m_bILPCheck
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bILPCheck = Value) Then
                m_bILPCheck = Value
                If m_UpdateHash.ContainsKey("ILPCheck") Then
                    m_UpdateHash("ILPCheck") = m_bILPCheck
                Else
                    m_UpdateHash.Add("ILPCheck", m_bILPCheck)
                End If
                RaiseEvent ILPCheckChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property ILPWaiver() As [Boolean]
        Get
            Return m_bILPWaiver
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bILPWaiver = Value) Then
                m_bILPWaiver = Value
                If m_UpdateHash.ContainsKey("ILPWaiver") Then
                    m_UpdateHash("ILPWaiver") = m_bILPWaiver
                Else
                    m_UpdateHash.Add("ILPWaiver", m_bILPWaiver)
                End If
                RaiseEvent ILPWaiverChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property EnglishP() As [Boolean]
        Get
            Return m_bEnglishP
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_bEnglishP = Value) Then
                m_bEnglishP = Value
                If m_UpdateHash.ContainsKey("EnglishP") Then
                    m_UpdateHash("EnglishP") = m_bEnglishP
                Else
                    m_UpdateHash.Add("EnglishP", m_bEnglishP)
                End If
                RaiseEvent EnglishPChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property SpecialLanguageID() As [Int32]
        Get
            Return m_iSpecialLanguageID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iSpecialLanguageID = Value) Then
                m_iSpecialLanguageID = Value
                If m_UpdateHash.ContainsKey("SpecialLanguageID") Then
                    m_UpdateHash("SpecialLanguageID") = m_iSpecialLanguageID
                Else
                    m_UpdateHash.Add("SpecialLanguageID", m_iSpecialLanguageID)
                End If
                RaiseEvent SpecialLanguageIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property TitleID() As [Int32]
        Get
            Return m_iTitleID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iTitleID = Value) Then
                m_iTitleID = Value
                If m_UpdateHash.ContainsKey("TitleID") Then
                    m_UpdateHash("TitleID") = m_iTitleID
                Else
                    m_UpdateHash.Add("TitleID", m_iTitleID)
                End If
                RaiseEvent TitleIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property NewPID() As [Int32]
        Get
            Return m_iNewPID
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iNewPID = Value) Then
                m_iNewPID = Value
                If m_UpdateHash.ContainsKey("NewPID") Then
                    m_UpdateHash("NewPID") = m_iNewPID
                Else
                    m_UpdateHash.Add("NewPID", m_iNewPID)
                End If
                RaiseEvent NewPIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property rNew() As [Boolean]
        Get
            Return m_brNew
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_brNew = Value) Then
                m_brNew = Value
                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash("rNew") = m_brNew
                Else
                    m_UpdateHash.Add("rNew", m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property rChange() As [Boolean]
        Get
            Return m_brChange
        End Get
        Set(ByVal Value As [Boolean])
            If Not (m_brChange = Value) Then
                m_brChange = Value
                If m_UpdateHash.ContainsKey("rChange") Then
                    m_UpdateHash("rChange") = m_brChange
                Else
                    m_UpdateHash.Add("rChange", m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tracked like any other field. Assigning a new value puts it in m_UpdateHash and raises
    ''' UpdateCounterChanged; assigning the value it already has records nothing.
    ''' </summary>
    Public Property UpdateCounter() As [Int32]
        Get
            Return m_iUpdateCounter
        End Get
        Set(ByVal Value As [Int32])
            If Not (m_iUpdateCounter = Value) Then
                m_iUpdateCounter = Value
                If m_UpdateHash.ContainsKey("UpdateCounter") Then
                    m_UpdateHash("UpdateCounter") = m_iUpdateCounter
                Else
                    m_UpdateHash.Add("UpdateCounter", m_iUpdateCounter)
                End If
                RaiseEvent UpdateCounterChanged(Me, New EventArgs)
            End If
        End Set
    End Property

#End Region

End Class

#End Region

#End Region
