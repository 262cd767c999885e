Imports FENVIBEX.DataTools

''' <summary>
''' Represents the single row of the Site Profile table. Every property keeps a fixed set of parts
''' in step: a field, a Changed event, a recorded setter, a Load line, a ToString line, a Clear
''' line, and a column and value in Add at matching positions. A field left out of any one of these
''' breaks that path.
''' </summary>
Public Class cSiteProfile
    ''' <summary>
    ''' This holds the hash of ToString taken at the last Load, Update or Add. It is 0 on a new or
    ''' cleared object.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Integer and Boolean fields initialised to Nothing hold 0 and False, and Date fields hold
    ''' DateTime.MinValue. Add and Update treat these defaults as Null.
    ''' </summary>
    Private m_iID As Integer = Nothing
    ''' <summary>
    ''' String fields start as "", but a setter can still store Nothing over a non-empty value,
    ''' because "X" &lt;&gt; Nothing is True in VB. After that, the getter returns Nothing, yet
    ''' comparison, ToString, Update and Add all treat it the same as "".
    ''' </summary>
    Private m_sCenterName As String = ""
    Private m_sAddress As String = ""
    Private m_sCity As String = ""
    ''' <summary>
    ''' Key used by the State property's lookup in the States table. At 0, after construction or
    ''' Clear, State still runs its query and asks for StateID = 0. Add writes 0 as Null, and Load
    ''' leaves a Null column at 0, so a round trip through Add and Load keeps the value.
    ''' </summary>
    Private m_iStateID As Integer = Nothing
    Private m_sZipCode As String = ""
    Private m_sZip9 As String = ""
    ''' <summary>
    ''' Holds Phone exactly as the setter received it. Load fills it with MakeNumeric's result, and
    ''' GetLoadedFormHashCode briefly swaps in that form while hashing. The held text can therefore
    ''' differ from what the next Load would put here.
    ''' </summary>
    Private m_sPhone As String = ""
    ''' <summary>
    ''' SizeofStaff is only stored and never used in a lookup. A value of 0 goes out as Null from
    ''' Add but as the number 0 from Update, because Update's numeric branch has no zero test.
    ''' </summary>
    Private m_iSizeofStaff As Integer = Nothing
    Private m_sMission As String = ""
    Private m_sFileServer As String = ""
    Private m_sSiteCode As String = ""
    ''' <summary>
    ''' The lowercase name is used the same way everywhere: as the column name in Load, the
    ''' change-list key, the INSERT column list and the ToString label.
    ''' </summary>
    Private m_semail As String = ""
    Private m_sLogoFile As String = ""
    ''' <summary>
    ''' The Ques fields mix String and Boolean types. The type, not the name, decides each field's
    ''' path: CStr or CBool in Load, Quote or the True/0 form in Add, and the quoted or unquoted
    ''' branch in Update.
    ''' </summary>
    Private m_sQues1A1A As String = ""
    Private m_sQues1A1B As String = ""
    ''' <summary>
    ''' Booleans have no null state here. A null column loads as False, and both writers send False
    ''' as a value, never as null: Add sends 0 and Update sends the text False.
    ''' </summary>
    Private m_bQues1A1C As Boolean = Nothing
    Private m_bQues1A2A As Boolean = Nothing
    ''' <summary>
    ''' A string field placed among the Boolean ones. Every method handles it together with the
    ''' other strings.
    ''' </summary>
    Private m_sQues1A2AOther As String = ""
    Private m_bQues1A2B As Boolean = Nothing
    Private m_bQues1A2C As Boolean = Nothing
    ''' <summary>
    ''' The Ques2 through Ques5 fields are all Boolean and follow the same rule as m_bQues1A1C.
    ''' </summary>
    Private m_bQues2A As Boolean = Nothing
    Private m_bQues2B As Boolean = Nothing
    Private m_bQues2C As Boolean = Nothing
    Private m_bQues2D As Boolean = Nothing
    Private m_bQues2E As Boolean = Nothing
    Private m_bQues2F As Boolean = Nothing
    Private m_bQues2G As Boolean = Nothing
    Private m_bQues2H As Boolean = Nothing
    Private m_bQues3A As Boolean = Nothing
    Private m_bQues3B As Boolean = Nothing
    Private m_bQues3C As Boolean = Nothing
    Private m_bQues3D As Boolean = Nothing
    Private m_bQues3E As Boolean = Nothing
    Private m_bQues3F1 As Boolean = Nothing
    Private m_bQues3F2 As Boolean = Nothing
    Private m_bQues3F3 As Boolean = Nothing
    Private m_bQues4A As Boolean = Nothing
    Private m_bQues4B As Boolean = Nothing
    Private m_bQues4C As Boolean = Nothing
    Private m_bQues4D As Boolean = Nothing
    Private m_bQues5A As Boolean = Nothing
    Private m_bQues5B As Boolean = Nothing
    ''' <summary>
    ''' FreeText1 through FreeText20 take the plain string path in every method. They get no
    ''' conversion beyond CStr on load and Quote on insert or update.
    ''' </summary>
    Private m_sFreeText1 As String = ""
    Private m_sFreeText2 As String = ""
    Private m_sFreeText3 As String = ""
    Private m_sFreeText4 As String = ""
    Private m_sFreeText5 As String = ""
    Private m_sFreeText6 As String = ""
    Private m_sFreeText7 As String = ""
    Private m_sFreeText8 As String = ""
    Private m_sFreeText9 As String = ""
    Private m_sFreeText10 As String = ""
    Private m_sFreeText11 As String = ""
    Private m_sFreeText12 As String = ""
    Private m_sFreeText13 As String = ""
    Private m_sFreeText14 As String = ""
    Private m_sFreeText15 As String = ""
    Private m_sFreeText16 As String = ""
    Private m_sFreeText17 As String = ""
    Private m_sFreeText18 As String = ""
    Private m_sFreeText19 As String = ""
    Private m_sFreeText20 As String = ""
    Private m_sDirectorNameandTitle As String = ""
    ''' <summary>
    ''' Handled like m_sPhone. Load and GetLoadedFormHashCode put it in MakeNumeric form, while the
    ''' setter stores whatever it is given.
    ''' </summary>
    Private m_sDirectorPhone As String = ""
    ''' <summary>
    ''' Update and Add turn both date fields into SQL through m_oDataClient.FormatDate. Their
    ''' written form therefore depends on that client rather than on this class.
    ''' </summary>
    Private m_dPlanYear As Date = Nothing
    Private m_sOMBControlNumber As String = ""
    Private m_dExpirationDate As Date = Nothing


    ''' <summary>
    ''' Each event fires only from its property setter when the value actually changes. That
    ''' includes the calls made during Load, but not Clear.
    ''' </summary>
    Public Event CenterNameChanged As EventHandler
    ''' <summary>
    ''' Each event is raised with this object as sender and an empty EventArgs, so a handler must
    ''' read the property to learn the new value. ID and State have no event: ID is written only
    ''' directly, and State has no field.
    ''' </summary>
    Public Event AddressChanged As EventHandler
    Public Event CityChanged As EventHandler
    Public Event StateIDChanged As EventHandler
    Public Event ZipCodeChanged As EventHandler
    Public Event Zip9Changed As EventHandler
    Public Event PhoneChanged As EventHandler
    Public Event SizeofStaffChanged As EventHandler
    Public Event MissionChanged As EventHandler
    Public Event FileServerChanged As EventHandler
    Public Event SiteCodeChanged As EventHandler
    Public Event emailChanged As EventHandler
    Public Event LogoFileChanged As EventHandler
    Public Event Ques1A1AChanged As EventHandler
    Public Event Ques1A1BChanged As EventHandler
    Public Event Ques1A1CChanged As EventHandler
    Public Event Ques1A2AChanged As EventHandler
    Public Event Ques1A2AOtherChanged As EventHandler
    Public Event Ques1A2BChanged As EventHandler
    Public Event Ques1A2CChanged As EventHandler
    Public Event Ques2AChanged As EventHandler
    Public Event Ques2BChanged As EventHandler
    Public Event Ques2CChanged As EventHandler
    Public Event Ques2DChanged As EventHandler
    Public Event Ques2EChanged As EventHandler
    Public Event Ques2FChanged As EventHandler
    Public Event Ques2GChanged As EventHandler
    Public Event Ques2HChanged As EventHandler
    Public Event Ques3AChanged As EventHandler
    Public Event Ques3BChanged As EventHandler
    Public Event Ques3CChanged As EventHandler
    Public Event Ques3DChanged As EventHandler
    Public Event Ques3EChanged As EventHandler
    Public Event Ques3F1Changed As EventHandler
    Public Event Ques3F2Changed As EventHandler
    Public Event Ques3F3Changed As EventHandler
    Public Event Ques4AChanged As EventHandler
    Public Event Ques4BChanged As EventHandler
    Public Event Ques4CChanged As EventHandler
    Public Event Ques4DChanged As EventHandler
    Public Event Ques5AChanged As EventHandler
    Public Event Ques5BChanged As EventHandler
    Public Event FreeText1Changed As EventHandler
    Public Event FreeText2Changed As EventHandler
    Public Event FreeText3Changed As EventHandler
    Public Event FreeText4Changed As EventHandler
    Public Event FreeText5Changed As EventHandler
    Public Event FreeText6Changed As EventHandler
    Public Event FreeText7Changed As EventHandler
    Public Event FreeText8Changed As EventHandler
    Public Event FreeText9Changed As EventHandler
    Public Event FreeText10Changed As EventHandler
    Public Event FreeText11Changed As EventHandler
    Public Event FreeText12Changed As EventHandler
    Public Event FreeText13Changed As EventHandler
    Public Event FreeText14Changed As EventHandler
    Public Event FreeText15Changed As EventHandler
    Public Event FreeText16Changed As EventHandler
    Public Event FreeText17Changed As EventHandler
    Public Event FreeText18Changed As EventHandler
    Public Event FreeText19Changed As EventHandler
    Public Event FreeText20Changed As EventHandler
    Public Event DirectorNameandTitleChanged As EventHandler
    Public Event DirectorPhoneChanged As EventHandler
    Public Event PlanYearChanged As EventHandler
    Public Event OMBControlNumberChanged As EventHandler
    Public Event ExpirationDateChanged As EventHandler

    ''' <summary>
    ''' Set once in the constructor and never replaced. Load, Update, Delete, Add and the State
    ''' lookup all run through it, and Update hands this same instance to its checking copy.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Maps column name to pending value. The keys are used as column names in the UPDATE
    ''' statement, so they must match the table's columns exactly.
    ''' </summary>
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' Only IsNew reads it. No method here consults it before acting, so Add, Update and Delete all
    ''' run whatever its value.
    ''' </summary>
    Private m_bIsNew As Boolean

#Region " Public Properties "

    ''' <summary>
    ''' Set only by Load, from the row, and by Add, from ExecuteInsert. Clear zeroes it, while
    ''' Update and Delete leave it alone. ToString includes it, so a stored row whose ID differs
    ''' fails Update's check even when every other column matches.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return m_iID
        End Get
    End Property

    ''' <summary>
    ''' Every read-write property from here through ExpirationDate has this same shape. Only the
    ''' field, the change-list key and the event differ, plus the type notes given at the first
    ''' Integer, Boolean and Date cases.
    ''' </summary>
    Public Property CenterName() As String
        Get
            Return (m_sCenterName)
        End Get
        Set(ByVal Value As String)
            ' The setter pattern repeated below works like this: an unchanged value does nothing.
            ' A changed value is stored, recorded in the change list under the column name, and
            ' then announced. Handlers of the event therefore already see HasChanges as True. VB's
            ' <> treats Nothing and "" as equal, so assigning Nothing to an empty field is not a
            ' change.
            If m_sCenterName <> Value Then
                m_sCenterName = Value

                ' The change list keeps only the latest value per column. Setting a field back to
                ' its loaded value leaves the entry in place, so HasChanges stays True and Update
                ' still writes it.
                If (m_UpdateHash.ContainsKey("CenterName")) Then
                    m_UpdateHash("CenterName") = m_sCenterName
                Else
                    m_UpdateHash.Add("CenterName", m_sCenterName)
                End If

                ' The event is raised after the field and the change list are both updated. If a
                ' handler throws, the exception leaves the setter with the new value already
                ' stored and recorded.
                RaiseEvent CenterNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Address() As String
        Get
            Return (m_sAddress)
        End Get
        Set(ByVal Value As String)
            If m_sAddress <> Value Then
                m_sAddress = Value

                If (m_UpdateHash.ContainsKey("Address")) Then
                    m_UpdateHash("Address") = m_sAddress
                Else
                    m_UpdateHash.Add("Address", m_sAddress)
                End If

                RaiseEvent AddressChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property City() As String
        Get
            Return (m_sCity)
        End Get
        Set(ByVal Value As String)
            If m_sCity <> Value Then
                m_sCity = Value

                If (m_UpdateHash.ContainsKey("City")) Then
                    m_UpdateHash("City") = m_sCity
                Else
                    m_UpdateHash.Add("City", m_sCity)
                End If

                RaiseEvent CityChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property StateID() As Integer
        Get
            Return (m_iStateID)
        End Get
        Set(ByVal Value As Integer)
            ' Integer fields compare by value, so setting the same number again raises no event.
            If m_iStateID <> Value Then
                m_iStateID = Value

                If (m_UpdateHash.ContainsKey("StateID")) Then
                    ' The change list stores the boxed Integer, not its text. That type is what
                    ' sends the entry down Update's unquoted numeric branch.
                    m_UpdateHash("StateID") = m_iStateID
                Else
                    m_UpdateHash.Add("StateID", m_iStateID)
                End If

                ' State is not cached, so a StateIDChanged handler that reads State gets the
                ' lookup for the new number.
                RaiseEvent StateIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    ''' <summary>
    ''' State has no field, setter or event, and it is absent from Load, ToString, Clear, Update and
    ''' Add. Each read fetches it from the States table using StateID as it is at that moment, e.g.
    ''' StateID 7 runs the query with "StateID = 7".
    ''' </summary>
    ReadOnly Property State() As String
        Get
            Dim oRet As Object

            ' StateID is formatted with "#0", which always gives at least one digit and no group
            ' separators, e.g. 0 gives "0" and 1234 gives "1234". The lookup runs a query on every
            ' read of State.
            oRet = m_oDataClient.ExecuteScalar("select StateCode from States where StateID = " & Me.StateID.ToString("#0"))

            ' A null StateCode gives an empty string. When no States row matches, ExecuteScalar
            ' returns Nothing, and Convert.ToString(Nothing) also yields an empty string.
            If (IsDBNull(oRet) = True) Then
                Return (String.Empty)
            Else
                ' Trim removes padding from the stored code, so a code saved with trailing spaces
                ' comes back without them.
                Return (Convert.ToString(oRet).Trim)
            End If
        End Get
    End Property

    Public Property ZipCode() As String
        Get
            Return (m_sZipCode)
        End Get
        Set(ByVal Value As String)
            If m_sZipCode <> Value Then
                m_sZipCode = Value

                If (m_UpdateHash.ContainsKey("ZipCode")) Then
                    m_UpdateHash("ZipCode") = m_sZipCode
                Else
                    m_UpdateHash.Add("ZipCode", m_sZipCode)
                End If

                RaiseEvent ZipCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Zip9() As String
        Get
            Return (m_sZip9)
        End Get
        Set(ByVal Value As String)
            If m_sZip9 <> Value Then
                m_sZip9 = Value

                If (m_UpdateHash.ContainsKey("Zip9")) Then
                    m_UpdateHash("Zip9") = m_sZip9
                Else
                    m_UpdateHash.Add("Zip9", m_sZip9)
                End If

                RaiseEvent Zip9Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return (m_sPhone)
        End Get
        Set(ByVal Value As String)
            ' The value is recorded exactly as given. Only Load applies MakeNumeric, so Phone can
            ' read differently after a set than after a later Load. GetLoadedFormHashCode bridges
            ' that gap when the baseline hash is rebuilt.
            If m_sPhone <> Value Then
                m_sPhone = Value

                If (m_UpdateHash.ContainsKey("Phone")) Then
                    m_UpdateHash("Phone") = m_sPhone
                Else
                    m_UpdateHash.Add("Phone", m_sPhone)
                End If

                RaiseEvent PhoneChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property SizeofStaff() As Integer
        Get
            Return (m_iSizeofStaff)
        End Get
        Set(ByVal Value As Integer)
            ' Setting 0 after a nonzero value records the 0, and Update then sends SizeofStaff =
            ' 0. Add would have sent Null for the same state.
            If m_iSizeofStaff <> Value Then
                m_iSizeofStaff = Value

                If (m_UpdateHash.ContainsKey("SizeofStaff")) Then
                    m_UpdateHash("SizeofStaff") = m_iSizeofStaff
                Else
                    m_UpdateHash.Add("SizeofStaff", m_iSizeofStaff)
                End If

                RaiseEvent SizeofStaffChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Mission() As String
        Get
            Return (m_sMission)
        End Get
        Set(ByVal Value As String)
            If m_sMission <> Value Then
                m_sMission = Value

                If (m_UpdateHash.ContainsKey("Mission")) Then
                    m_UpdateHash("Mission") = m_sMission
                Else
                    m_UpdateHash.Add("Mission", m_sMission)
                End If

                RaiseEvent MissionChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FileServer() As String
        Get
            Return (m_sFileServer)
        End Get
        Set(ByVal Value As String)
            If m_sFileServer <> Value Then
                m_sFileServer = Value

                If (m_UpdateHash.ContainsKey("FileServer")) Then
                    m_UpdateHash("FileServer") = m_sFileServer
                Else
                    m_UpdateHash.Add("FileServer", m_sFileServer)
                End If

                RaiseEvent FileServerChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property SiteCode() As String
        Get
            Return (m_sSiteCode)
        End Get
        Set(ByVal Value As String)
            If m_sSiteCode <> Value Then
                m_sSiteCode = Value

                If (m_UpdateHash.ContainsKey("SiteCode")) Then
                    m_UpdateHash("SiteCode") = m_sSiteCode
                Else
                    m_UpdateHash.Add("SiteCode", m_sSiteCode)
                End If

                RaiseEvent SiteCodeChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property email() As String
        Get
            Return (m_semail)
        End Get
        Set(ByVal Value As String)
            If m_semail <> Value Then
                m_semail = Value

                ' The key is spelled exactly as the column is in Load and Add. Hashtable keys
                ' compare case-sensitively by default, so a different spelling would become a
                ' separate entry and a separate SET item.
                If (m_UpdateHash.ContainsKey("email")) Then
                    m_UpdateHash("email") = m_semail
                Else
                    m_UpdateHash.Add("email", m_semail)
                End If

                RaiseEvent emailChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property LogoFile() As String
        Get
            Return (m_sLogoFile)
        End Get
        Set(ByVal Value As String)
            If m_sLogoFile <> Value Then
                m_sLogoFile = Value

                If (m_UpdateHash.ContainsKey("LogoFile")) Then
                    m_UpdateHash("LogoFile") = m_sLogoFile
                Else
                    m_UpdateHash.Add("LogoFile", m_sLogoFile)
                End If

                RaiseEvent LogoFileChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A1A() As String
        Get
            Return (m_sQues1A1A)
        End Get
        Set(ByVal Value As String)
            ' Ques1A1A and Ques1A1B are strings, unlike Ques1A1C below. An empty one therefore
            ' goes out as null from both Update and Add.
            If m_sQues1A1A <> Value Then
                m_sQues1A1A = Value

                If (m_UpdateHash.ContainsKey("Ques1A1A")) Then
                    m_UpdateHash("Ques1A1A") = m_sQues1A1A
                Else
                    m_UpdateHash.Add("Ques1A1A", m_sQues1A1A)
                End If

                RaiseEvent Ques1A1AChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A1B() As String
        Get
            Return (m_sQues1A1B)
        End Get
        Set(ByVal Value As String)
            If m_sQues1A1B <> Value Then
                m_sQues1A1B = Value

                If (m_UpdateHash.ContainsKey("Ques1A1B")) Then
                    m_UpdateHash("Ques1A1B") = m_sQues1A1B
                Else
                    m_UpdateHash.Add("Ques1A1B", m_sQues1A1B)
                End If

                RaiseEvent Ques1A1BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A1C() As Boolean
        Get
            Return (m_bQues1A1C)
        End Get
        Set(ByVal Value As Boolean)
            ' Boolean fields start at False, so setting False on a fresh or cleared object is not
            ' a change and is not recorded.
            If m_bQues1A1C <> Value Then
                m_bQues1A1C = Value

                If (m_UpdateHash.ContainsKey("Ques1A1C")) Then
                    ' The entry is a boxed Boolean. Update's IsNumeric test accepts it, so it is
                    ' written unquoted as True or False.
                    m_UpdateHash("Ques1A1C") = m_bQues1A1C
                Else
                    m_UpdateHash.Add("Ques1A1C", m_bQues1A1C)
                End If

                RaiseEvent Ques1A1CChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A2A() As Boolean
        Get
            Return (m_bQues1A2A)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues1A2A <> Value Then
                m_bQues1A2A = Value

                If (m_UpdateHash.ContainsKey("Ques1A2A")) Then
                    m_UpdateHash("Ques1A2A") = m_bQues1A2A
                Else
                    m_UpdateHash.Add("Ques1A2A", m_bQues1A2A)
                End If

                RaiseEvent Ques1A2AChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A2AOther() As String
        Get
            Return (m_sQues1A2AOther)
        End Get
        Set(ByVal Value As String)
            ' Its change-list entry is a String, so Update quotes it, while the Boolean neighbours
            ' on either side take the unquoted branch.
            If m_sQues1A2AOther <> Value Then
                m_sQues1A2AOther = Value

                If (m_UpdateHash.ContainsKey("Ques1A2AOther")) Then
                    m_UpdateHash("Ques1A2AOther") = m_sQues1A2AOther
                Else
                    m_UpdateHash.Add("Ques1A2AOther", m_sQues1A2AOther)
                End If

                RaiseEvent Ques1A2AOtherChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A2B() As Boolean
        Get
            Return (m_bQues1A2B)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues1A2B <> Value Then
                m_bQues1A2B = Value

                If (m_UpdateHash.ContainsKey("Ques1A2B")) Then
                    m_UpdateHash("Ques1A2B") = m_bQues1A2B
                Else
                    m_UpdateHash.Add("Ques1A2B", m_bQues1A2B)
                End If

                RaiseEvent Ques1A2BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques1A2C() As Boolean
        Get
            Return (m_bQues1A2C)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues1A2C <> Value Then
                m_bQues1A2C = Value

                If (m_UpdateHash.ContainsKey("Ques1A2C")) Then
                    m_UpdateHash("Ques1A2C") = m_bQues1A2C
                Else
                    m_UpdateHash.Add("Ques1A2C", m_bQues1A2C)
                End If

                RaiseEvent Ques1A2CChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2A() As Boolean
        Get
            Return (m_bQues2A)
        End Get
        Set(ByVal Value As Boolean)
            ' Worked case: set Ques2A to True and then back to False. The entry ends up holding
            ' False, so Update still sends Ques2A = False even though the field matches its
            ' default. Add would send 0 for the same state.
            If m_bQues2A <> Value Then
                m_bQues2A = Value

                If (m_UpdateHash.ContainsKey("Ques2A")) Then
                    m_UpdateHash("Ques2A") = m_bQues2A
                Else
                    m_UpdateHash.Add("Ques2A", m_bQues2A)
                End If

                RaiseEvent Ques2AChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2B() As Boolean
        Get
            Return (m_bQues2B)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2B <> Value Then
                m_bQues2B = Value

                If (m_UpdateHash.ContainsKey("Ques2B")) Then
                    m_UpdateHash("Ques2B") = m_bQues2B
                Else
                    m_UpdateHash.Add("Ques2B", m_bQues2B)
                End If

                RaiseEvent Ques2BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2C() As Boolean
        Get
            Return (m_bQues2C)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2C <> Value Then
                m_bQues2C = Value

                If (m_UpdateHash.ContainsKey("Ques2C")) Then
                    m_UpdateHash("Ques2C") = m_bQues2C
                Else
                    m_UpdateHash.Add("Ques2C", m_bQues2C)
                End If

                RaiseEvent Ques2CChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2D() As Boolean
        Get
            Return (m_bQues2D)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2D <> Value Then
                m_bQues2D = Value

                If (m_UpdateHash.ContainsKey("Ques2D")) Then
                    m_UpdateHash("Ques2D") = m_bQues2D
                Else
                    m_UpdateHash.Add("Ques2D", m_bQues2D)
                End If

                RaiseEvent Ques2DChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2E() As Boolean
        Get
            Return (m_bQues2E)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2E <> Value Then
                m_bQues2E = Value

                If (m_UpdateHash.ContainsKey("Ques2E")) Then
                    m_UpdateHash("Ques2E") = m_bQues2E
                Else
                    m_UpdateHash.Add("Ques2E", m_bQues2E)
                End If

                RaiseEvent Ques2EChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2F() As Boolean
        Get
            Return (m_bQues2F)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2F <> Value Then
                m_bQues2F = Value

                If (m_UpdateHash.ContainsKey("Ques2F")) Then
                    m_UpdateHash("Ques2F") = m_bQues2F
                Else
                    m_UpdateHash.Add("Ques2F", m_bQues2F)
                End If

                RaiseEvent Ques2FChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2G() As Boolean
        Get
            Return (m_bQues2G)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2G <> Value Then
                m_bQues2G = Value

                If (m_UpdateHash.ContainsKey("Ques2G")) Then
                    m_UpdateHash("Ques2G") = m_bQues2G
                Else
                    m_UpdateHash.Add("Ques2G", m_bQues2G)
                End If

                RaiseEvent Ques2GChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques2H() As Boolean
        Get
            Return (m_bQues2H)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues2H <> Value Then
                m_bQues2H = Value

                If (m_UpdateHash.ContainsKey("Ques2H")) Then
                    m_UpdateHash("Ques2H") = m_bQues2H
                Else
                    m_UpdateHash.Add("Ques2H", m_bQues2H)
                End If

                RaiseEvent Ques2HChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3A() As Boolean
        Get
            Return (m_bQues3A)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3A <> Value Then
                m_bQues3A = Value

                If (m_UpdateHash.ContainsKey("Ques3A")) Then
                    m_UpdateHash("Ques3A") = m_bQues3A
                Else
                    m_UpdateHash.Add("Ques3A", m_bQues3A)
                End If

                RaiseEvent Ques3AChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3B() As Boolean
        Get
            Return (m_bQues3B)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3B <> Value Then
                m_bQues3B = Value

                If (m_UpdateHash.ContainsKey("Ques3B")) Then
                    m_UpdateHash("Ques3B") = m_bQues3B
                Else
                    m_UpdateHash.Add("Ques3B", m_bQues3B)
                End If

                RaiseEvent Ques3BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3C() As Boolean
        Get
            Return (m_bQues3C)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3C <> Value Then
                m_bQues3C = Value

                If (m_UpdateHash.ContainsKey("Ques3C")) Then
                    m_UpdateHash("Ques3C") = m_bQues3C
                Else
                    m_UpdateHash.Add("Ques3C", m_bQues3C)
                End If

                RaiseEvent Ques3CChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3D() As Boolean
        Get
            Return (m_bQues3D)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3D <> Value Then
                m_bQues3D = Value

                If (m_UpdateHash.ContainsKey("Ques3D")) Then
                    m_UpdateHash("Ques3D") = m_bQues3D
                Else
                    m_UpdateHash.Add("Ques3D", m_bQues3D)
                End If

                RaiseEvent Ques3DChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3E() As Boolean
        Get
            Return (m_bQues3E)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3E <> Value Then
                m_bQues3E = Value

                If (m_UpdateHash.ContainsKey("Ques3E")) Then
                    m_UpdateHash("Ques3E") = m_bQues3E
                Else
                    m_UpdateHash.Add("Ques3E", m_bQues3E)
                End If

                RaiseEvent Ques3EChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3F1() As Boolean
        Get
            Return (m_bQues3F1)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3F1 <> Value Then
                m_bQues3F1 = Value

                If (m_UpdateHash.ContainsKey("Ques3F1")) Then
                    m_UpdateHash("Ques3F1") = m_bQues3F1
                Else
                    m_UpdateHash.Add("Ques3F1", m_bQues3F1)
                End If

                RaiseEvent Ques3F1Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3F2() As Boolean
        Get
            Return (m_bQues3F2)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3F2 <> Value Then
                m_bQues3F2 = Value

                If (m_UpdateHash.ContainsKey("Ques3F2")) Then
                    m_UpdateHash("Ques3F2") = m_bQues3F2
                Else
                    m_UpdateHash.Add("Ques3F2", m_bQues3F2)
                End If

                RaiseEvent Ques3F2Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques3F3() As Boolean
        Get
            Return (m_bQues3F3)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues3F3 <> Value Then
                m_bQues3F3 = Value

                If (m_UpdateHash.ContainsKey("Ques3F3")) Then
                    m_UpdateHash("Ques3F3") = m_bQues3F3
                Else
                    m_UpdateHash.Add("Ques3F3", m_bQues3F3)
                End If

                RaiseEvent Ques3F3Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques4A() As Boolean
        Get
            Return (m_bQues4A)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues4A <> Value Then
                m_bQues4A = Value

                If (m_UpdateHash.ContainsKey("Ques4A")) Then
                    m_UpdateHash("Ques4A") = m_bQues4A
                Else
                    m_UpdateHash.Add("Ques4A", m_bQues4A)
                End If

                RaiseEvent Ques4AChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Ques4B() As Boolean
        Get
            Return (m_bQues4B)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues4B <> Value Then
                m_bQues4B = Value

                If (m_UpdateHash.ContainsKey("Ques4B")) Then
                    m_UpdateHash("Ques4B") = m_bQues4B
                Else
                    m_UpdateHash.Add("Ques4B", m_bQues4B)
                End If

                RaiseEvent Ques4BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques4C() As Boolean
        Get
            Return (m_bQues4C)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues4C <> Value Then
                m_bQues4C = Value

                If (m_UpdateHash.ContainsKey("Ques4C")) Then
                    m_UpdateHash("Ques4C") = m_bQues4C
                Else
                    m_UpdateHash.Add("Ques4C", m_bQues4C)
                End If

                RaiseEvent Ques4CChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques4D() As Boolean
        Get
            Return (m_bQues4D)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues4D <> Value Then
                m_bQues4D = Value

                If (m_UpdateHash.ContainsKey("Ques4D")) Then
                    m_UpdateHash("Ques4D") = m_bQues4D
                Else
                    m_UpdateHash.Add("Ques4D", m_bQues4D)
                End If

                RaiseEvent Ques4DChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques5A() As Boolean
        Get
            Return (m_bQues5A)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues5A <> Value Then
                m_bQues5A = Value

                If (m_UpdateHash.ContainsKey("Ques5A")) Then
                    m_UpdateHash("Ques5A") = m_bQues5A
                Else
                    m_UpdateHash.Add("Ques5A", m_bQues5A)
                End If

                RaiseEvent Ques5AChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property Ques5B() As Boolean
        Get
            Return (m_bQues5B)
        End Get
        Set(ByVal Value As Boolean)
            If m_bQues5B <> Value Then
                m_bQues5B = Value

                If (m_UpdateHash.ContainsKey("Ques5B")) Then
                    m_UpdateHash("Ques5B") = m_bQues5B
                Else
                    m_UpdateHash.Add("Ques5B", m_bQues5B)
                End If

                RaiseEvent Ques5BChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText1() As String
        Get
            Return (m_sFreeText1)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText1 <> Value Then
                m_sFreeText1 = Value

                If (m_UpdateHash.ContainsKey("FreeText1")) Then
                    m_UpdateHash("FreeText1") = m_sFreeText1
                Else
                    m_UpdateHash.Add("FreeText1", m_sFreeText1)
                End If

                RaiseEvent FreeText1Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText2() As String
        Get
            Return (m_sFreeText2)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText2 <> Value Then
                m_sFreeText2 = Value

                If (m_UpdateHash.ContainsKey("FreeText2")) Then
                    m_UpdateHash("FreeText2") = m_sFreeText2
                Else
                    m_UpdateHash.Add("FreeText2", m_sFreeText2)
                End If

                RaiseEvent FreeText2Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText3() As String
        Get
            Return (m_sFreeText3)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText3 <> Value Then
                m_sFreeText3 = Value

                If (m_UpdateHash.ContainsKey("FreeText3")) Then
                    m_UpdateHash("FreeText3") = m_sFreeText3
                Else
                    m_UpdateHash.Add("FreeText3", m_sFreeText3)
                End If

                RaiseEvent FreeText3Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText4() As String
        Get
            Return (m_sFreeText4)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText4 <> Value Then
                m_sFreeText4 = Value

                If (m_UpdateHash.ContainsKey("FreeText4")) Then
                    m_UpdateHash("FreeText4") = m_sFreeText4
                Else
                    m_UpdateHash.Add("FreeText4", m_sFreeText4)
                End If

                RaiseEvent FreeText4Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText5() As String
        Get
            Return (m_sFreeText5)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText5 <> Value Then
                m_sFreeText5 = Value

                If (m_UpdateHash.ContainsKey("FreeText5")) Then
                    m_UpdateHash("FreeText5") = m_sFreeText5
                Else
                    m_UpdateHash.Add("FreeText5", m_sFreeText5)
                End If

                RaiseEvent FreeText5Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText6() As String
        Get
            Return (m_sFreeText6)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText6 <> Value Then
                m_sFreeText6 = Value

                If (m_UpdateHash.ContainsKey("FreeText6")) Then
                    m_UpdateHash("FreeText6") = m_sFreeText6
                Else
                    m_UpdateHash.Add("FreeText6", m_sFreeText6)
                End If

                RaiseEvent FreeText6Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText7() As String
        Get
            Return (m_sFreeText7)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText7 <> Value Then
                m_sFreeText7 = Value

                If (m_UpdateHash.ContainsKey("FreeText7")) Then
                    m_UpdateHash("FreeText7") = m_sFreeText7
                Else
                    m_UpdateHash.Add("FreeText7", m_sFreeText7)
                End If

                RaiseEvent FreeText7Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText8() As String
        Get
            Return (m_sFreeText8)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText8 <> Value Then
                m_sFreeText8 = Value

                If (m_UpdateHash.ContainsKey("FreeText8")) Then
                    m_UpdateHash("FreeText8") = m_sFreeText8
                Else
                    m_UpdateHash.Add("FreeText8", m_sFreeText8)
                End If

                RaiseEvent FreeText8Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText9() As String
        Get
            Return (m_sFreeText9)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText9 <> Value Then
                m_sFreeText9 = Value

                If (m_UpdateHash.ContainsKey("FreeText9")) Then
                    m_UpdateHash("FreeText9") = m_sFreeText9
                Else
                    m_UpdateHash.Add("FreeText9", m_sFreeText9)
                End If

                RaiseEvent FreeText9Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText10() As String
        Get
            Return (m_sFreeText10)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText10 <> Value Then
                m_sFreeText10 = Value

                If (m_UpdateHash.ContainsKey("FreeText10")) Then
                    m_UpdateHash("FreeText10") = m_sFreeText10
                Else
                    m_UpdateHash.Add("FreeText10", m_sFreeText10)
                End If

                RaiseEvent FreeText10Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText11() As String
        Get
            Return (m_sFreeText11)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText11 <> Value Then
                m_sFreeText11 = Value

                If (m_UpdateHash.ContainsKey("FreeText11")) Then
                    m_UpdateHash("FreeText11") = m_sFreeText11
                Else
                    m_UpdateHash.Add("FreeText11", m_sFreeText11)
                End If

                RaiseEvent FreeText11Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText12() As String
        Get
            Return (m_sFreeText12)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText12 <> Value Then
                m_sFreeText12 = Value

                If (m_UpdateHash.ContainsKey("FreeText12")) Then
                    m_UpdateHash("FreeText12") = m_sFreeText12
                Else
                    m_UpdateHash.Add("FreeText12", m_sFreeText12)
                End If

                RaiseEvent FreeText12Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText13() As String
        Get
            Return (m_sFreeText13)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText13 <> Value Then
                m_sFreeText13 = Value

                If (m_UpdateHash.ContainsKey("FreeText13")) Then
                    m_UpdateHash("FreeText13") = m_sFreeText13
                Else
                    m_UpdateHash.Add("FreeText13", m_sFreeText13)
                End If

                RaiseEvent FreeText13Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText14() As String
        Get
            Return (m_sFreeText14)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText14 <> Value Then
                m_sFreeText14 = Value

                If (m_UpdateHash.ContainsKey("FreeText14")) Then
                    m_UpdateHash("FreeText14") = m_sFreeText14
                Else
                    m_UpdateHash.Add("FreeText14", m_sFreeText14)
                End If

                RaiseEvent FreeText14Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText15() As String
        Get
            Return (m_sFreeText15)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText15 <> Value Then
                m_sFreeText15 = Value

                If (m_UpdateHash.ContainsKey("FreeText15")) Then
                    m_UpdateHash("FreeText15") = m_sFreeText15
                Else
                    m_UpdateHash.Add("FreeText15", m_sFreeText15)
                End If

                RaiseEvent FreeText15Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText16() As String
        Get
            Return (m_sFreeText16)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText16 <> Value Then
                m_sFreeText16 = Value

                If (m_UpdateHash.ContainsKey("FreeText16")) Then
                    m_UpdateHash("FreeText16") = m_sFreeText16
                Else
                    m_UpdateHash.Add("FreeText16", m_sFreeText16)
                End If

                RaiseEvent FreeText16Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText17() As String
        Get
            Return (m_sFreeText17)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText17 <> Value Then
                m_sFreeText17 = Value

                If (m_UpdateHash.ContainsKey("FreeText17")) Then
                    m_UpdateHash("FreeText17") = m_sFreeText17
                Else
                    m_UpdateHash.Add("FreeText17", m_sFreeText17)
                End If

                RaiseEvent FreeText17Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText18() As String
        Get
            Return (m_sFreeText18)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText18 <> Value Then
                m_sFreeText18 = Value

                If (m_UpdateHash.ContainsKey("FreeText18")) Then
                    m_UpdateHash("FreeText18") = m_sFreeText18
                Else
                    m_UpdateHash.Add("FreeText18", m_sFreeText18)
                End If

                RaiseEvent FreeText18Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText19() As String
        Get
            Return (m_sFreeText19)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText19 <> Value Then
                m_sFreeText19 = Value

                If (m_UpdateHash.ContainsKey("FreeText19")) Then
                    m_UpdateHash("FreeText19") = m_sFreeText19
                Else
                    m_UpdateHash.Add("FreeText19", m_sFreeText19)
                End If

                RaiseEvent FreeText19Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property FreeText20() As String
        Get
            Return (m_sFreeText20)
        End Get
        Set(ByVal Value As String)
            If m_sFreeText20 <> Value Then
                m_sFreeText20 = Value

                If (m_UpdateHash.ContainsKey("FreeText20")) Then
                    m_UpdateHash("FreeText20") = m_sFreeText20
                Else
                    m_UpdateHash.Add("FreeText20", m_sFreeText20)
                End If

                RaiseEvent FreeText20Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property DirectorNameandTitle() As String
        Get
            Return (m_sDirectorNameandTitle)
        End Get
        Set(ByVal Value As String)
            If m_sDirectorNameandTitle <> Value Then
                m_sDirectorNameandTitle = Value

                If (m_UpdateHash.ContainsKey("DirectorNameandTitle")) Then
                    m_UpdateHash("DirectorNameandTitle") = m_sDirectorNameandTitle
                Else
                    m_UpdateHash.Add("DirectorNameandTitle", m_sDirectorNameandTitle)
                End If

                RaiseEvent DirectorNameandTitleChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property DirectorPhone() As String
        Get
            Return (m_sDirectorPhone)
        End Get
        Set(ByVal Value As String)
            ' As with Phone, this stores the raw value. Load and GetLoadedFormHashCode are the
            ' only places that put DirectorPhone into MakeNumeric form.
            If m_sDirectorPhone <> Value Then
                m_sDirectorPhone = Value

                If (m_UpdateHash.ContainsKey("DirectorPhone")) Then
                    m_UpdateHash("DirectorPhone") = m_sDirectorPhone
                Else
                    m_UpdateHash.Add("DirectorPhone", m_sDirectorPhone)
                End If

                RaiseEvent DirectorPhoneChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property PlanYear() As Date
        Get
            Return (m_dPlanYear)
        End Get
        Set(ByVal Value As Date)
            ' Date fields start at DateTime.MinValue. Setting that value on a fresh object records
            ' nothing, and Update or Add writes it as null.
            If m_dPlanYear <> Value Then
                m_dPlanYear = Value

                If (m_UpdateHash.ContainsKey("PlanYear")) Then
                    ' The entry is a boxed Date rather than text. That is what lets Update's
                    ' IsDate branch catch it and hand it to FormatDate.
                    m_UpdateHash("PlanYear") = m_dPlanYear
                Else
                    m_UpdateHash.Add("PlanYear", m_dPlanYear)
                End If

                RaiseEvent PlanYearChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property OMBControlNumber() As String
        Get
            Return (m_sOMBControlNumber)
        End Get
        Set(ByVal Value As String)
            If m_sOMBControlNumber <> Value Then
                m_sOMBControlNumber = Value

                If (m_UpdateHash.ContainsKey("OMBControlNumber")) Then
                    m_UpdateHash("OMBControlNumber") = m_sOMBControlNumber
                Else
                    m_UpdateHash.Add("OMBControlNumber", m_sOMBControlNumber)
                End If

                RaiseEvent OMBControlNumberChanged(Me, New EventArgs)
            End If
        End Set
    End Property

    Public Property ExpirationDate() As Date
        Get
            Return (m_dExpirationDate)
        End Get
        Set(ByVal Value As Date)
            ' Same rule as PlanYear: assigning DateTime.MinValue after a real date records
            ' MinValue, and Update turns that into ExpirationDate = null.
            If m_dExpirationDate <> Value Then
                m_dExpirationDate = Value

                If (m_UpdateHash.ContainsKey("ExpirationDate")) Then
                    m_UpdateHash("ExpirationDate") = m_dExpirationDate
                Else
                    m_UpdateHash.Add("ExpirationDate", m_dExpirationDate)
                End If

                RaiseEvent ExpirationDateChanged(Me, New EventArgs)
            End If
        End Set
    End Property


    ''' <summary>
    ''' True after construction, Clear, an unsuccessful Load or Delete. False after a successful
    ''' Load, Update or Add.
    ''' </summary>
    ReadOnly Property IsNew() As Boolean
        Get
            Return (m_bIsNew)
        End Get
    End Property

    ReadOnly Property HasChanges() As Boolean
        Get
            ' This counts columns touched since the last Load, Update or Add, not columns whose
            ' value differs from the database.
            Return (m_UpdateHash.Count <> 0)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The data client is kept for the object's lifetime and used for every query. A new object
    ''' starts with an empty change list and IsNew True until Load finds a row or Add succeeds.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase)
        ' ByRef would let the constructor replace the caller's variable, but the parameter is only
        ' read, so the caller's reference stays unchanged.
        m_oDataClient = _oDataClient
        ' Every setter and HasChanges use the change list, so it has to exist before any other
        ' member can run.
        m_UpdateHash = New Hashtable
        ' m_OriginalHashCode keeps its initial 0 until Load, Update or Add sets it. A checked
        ' Update on a fresh object compares against that 0.
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Replaces the object's state with the first row of the table. Returns True only when a row
    ''' was found. Exceptions from the query propagate after the reader is closed.
    ''' </summary>
    Public Function Load() As Boolean
        ' bRet turns True only when a row is read. Any exception leaves through the Catch before
        ' the Return, so a returned False means the table had no row.
        Dim bRet As Boolean = False
        Dim sSQL As String

        ' Declared outside Try so that Finally can reach it. If ExecuteReader throws, it stays
        ' Nothing and the close is skipped.
        Dim oReader As IDataReader = Nothing
        Try

            ' Clear resets every field to its default first. Each setter call below then fires
            ' only when the column differs from that default. A column holding "", 0 or False
            ' raises no change event, while every other loaded column raises its event during
            ' Load.
            Me.Clear()
            ' The query has no ORDER BY, so if the table holds several rows the database chooses
            ' which one Top 1 returns. Update and Delete act on all rows, not just the one read
            ' here.
            sSQL = "SELECT Top 1 * FROM [Site Profile] "

            ' The reader stays open while the columns are read and is closed in Finally on every
            ' path.
            oReader = m_oDataClient.ExecuteReader(sSQL)

            ' Only the first row returned is read. If the table has no row, Load returns False and
            ' leaves the object cleared, with IsNew still True.
            If (oReader.Read = True) Then
                ' ID is read-only, so it is written to the field directly. It never enters the
                ' change list and is never part of an UPDATE.
                If (IsDBNull(oReader("ID")) = False) Then m_iID = CInt(oReader("ID"))
                ' Every column is read by name, so each name here must exist in the result of
                ' SELECT *. A null column is skipped, leaving the default that Clear just set.
                If (IsDBNull(oReader("CenterName")) = False) Then Me.CenterName = CStr(oReader("CenterName"))
                If (IsDBNull(oReader("Address")) = False) Then Me.Address = CStr(oReader("Address"))
                If (IsDBNull(oReader("City")) = False) Then Me.City = CStr(oReader("City"))
                If (IsDBNull(oReader("StateID")) = False) Then Me.StateID = CInt(oReader("StateID"))
                If (IsDBNull(oReader("ZipCode")) = False) Then Me.ZipCode = CStr(oReader("ZipCode"))
                If (IsDBNull(oReader("Zip9")) = False) Then Me.Zip9 = CStr(oReader("Zip9"))
                ' Phone is stored as MakeNumeric's result, not the raw column text. The hash and
                ' the concurrency check therefore both see the transformed value. The same applies
                ' to DirectorPhone below.
                If (IsDBNull(oReader("Phone")) = False) Then Me.Phone = StringFormatting.MakeNumeric(CStr(oReader("Phone")))
                ' CInt throws if the stored value cannot be converted or lies outside Integer
                ' range. That ends Load at this column.
                If (IsDBNull(oReader("SizeofStaff")) = False) Then Me.SizeofStaff = CInt(oReader("SizeofStaff"))
                If (IsDBNull(oReader("Mission")) = False) Then Me.Mission = CStr(oReader("Mission"))
                If (IsDBNull(oReader("FileServer")) = False) Then Me.FileServer = CStr(oReader("FileServer"))
                If (IsDBNull(oReader("SiteCode")) = False) Then Me.SiteCode = CStr(oReader("SiteCode"))
                If (IsDBNull(oReader("email")) = False) Then Me.email = CStr(oReader("email"))
                If (IsDBNull(oReader("LogoFile")) = False) Then Me.LogoFile = CStr(oReader("LogoFile"))
                If (IsDBNull(oReader("Ques1A1A")) = False) Then Me.Ques1A1A = CStr(oReader("Ques1A1A"))
                If (IsDBNull(oReader("Ques1A1B")) = False) Then Me.Ques1A1B = CStr(oReader("Ques1A1B"))
                ' CBool converts the column to Boolean. For a numeric column, 0 gives False and
                ' any other value gives True.
                If (IsDBNull(oReader("Ques1A1C")) = False) Then Me.Ques1A1C = CBool(oReader("Ques1A1C"))
                If (IsDBNull(oReader("Ques1A2A")) = False) Then Me.Ques1A2A = CBool(oReader("Ques1A2A"))
                If (IsDBNull(oReader("Ques1A2AOther")) = False) Then Me.Ques1A2AOther = CStr(oReader("Ques1A2AOther"))
                If (IsDBNull(oReader("Ques1A2B")) = False) Then Me.Ques1A2B = CBool(oReader("Ques1A2B"))
                If (IsDBNull(oReader("Ques1A2C")) = False) Then Me.Ques1A2C = CBool(oReader("Ques1A2C"))
                If (IsDBNull(oReader("Ques2A")) = False) Then Me.Ques2A = CBool(oReader("Ques2A"))
                If (IsDBNull(oReader("Ques2B")) = False) Then Me.Ques2B = CBool(oReader("Ques2B"))
                If (IsDBNull(oReader("Ques2C")) = False) Then Me.Ques2C = CBool(oReader("Ques2C"))
                If (IsDBNull(oReader("Ques2D")) = False) Then Me.Ques2D = CBool(oReader("Ques2D"))
                If (IsDBNull(oReader("Ques2E")) = False) Then Me.Ques2E = CBool(oReader("Ques2E"))
                If (IsDBNull(oReader("Ques2F")) = False) Then Me.Ques2F = CBool(oReader("Ques2F"))
                If (IsDBNull(oReader("Ques2G")) = False) Then Me.Ques2G = CBool(oReader("Ques2G"))
                If (IsDBNull(oReader("Ques2H")) = False) Then Me.Ques2H = CBool(oReader("Ques2H"))
                If (IsDBNull(oReader("Ques3A")) = False) Then Me.Ques3A = CBool(oReader("Ques3A"))
                If (IsDBNull(oReader("Ques3B")) = False) Then Me.Ques3B = CBool(oReader("Ques3B"))
                If (IsDBNull(oReader("Ques3C")) = False) Then Me.Ques3C = CBool(oReader("Ques3C"))
                If (IsDBNull(oReader("Ques3D")) = False) Then Me.Ques3D = CBool(oReader("Ques3D"))
                If (IsDBNull(oReader("Ques3E")) = False) Then Me.Ques3E = CBool(oReader("Ques3E"))
                If (IsDBNull(oReader("Ques3F1")) = False) Then Me.Ques3F1 = CBool(oReader("Ques3F1"))
                If (IsDBNull(oReader("Ques3F2")) = False) Then Me.Ques3F2 = CBool(oReader("Ques3F2"))
                If (IsDBNull(oReader("Ques3F3")) = False) Then Me.Ques3F3 = CBool(oReader("Ques3F3"))
                If (IsDBNull(oReader("Ques4A")) = False) Then Me.Ques4A = CBool(oReader("Ques4A"))
                If (IsDBNull(oReader("Ques4B")) = False) Then Me.Ques4B = CBool(oReader("Ques4B"))
                If (IsDBNull(oReader("Ques4C")) = False) Then Me.Ques4C = CBool(oReader("Ques4C"))
                If (IsDBNull(oReader("Ques4D")) = False) Then Me.Ques4D = CBool(oReader("Ques4D"))
                If (IsDBNull(oReader("Ques5A")) = False) Then Me.Ques5A = CBool(oReader("Ques5A"))
                If (IsDBNull(oReader("Ques5B")) = False) Then Me.Ques5B = CBool(oReader("Ques5B"))
                If (IsDBNull(oReader("FreeText1")) = False) Then Me.FreeText1 = CStr(oReader("FreeText1"))
                If (IsDBNull(oReader("FreeText2")) = False) Then Me.FreeText2 = CStr(oReader("FreeText2"))
                If (IsDBNull(oReader("FreeText3")) = False) Then Me.FreeText3 = CStr(oReader("FreeText3"))
                If (IsDBNull(oReader("FreeText4")) = False) Then Me.FreeText4 = CStr(oReader("FreeText4"))
                If (IsDBNull(oReader("FreeText5")) = False) Then Me.FreeText5 = CStr(oReader("FreeText5"))
                If (IsDBNull(oReader("FreeText6")) = False) Then Me.FreeText6 = CStr(oReader("FreeText6"))
                If (IsDBNull(oReader("FreeText7")) = False) Then Me.FreeText7 = CStr(oReader("FreeText7"))
                If (IsDBNull(oReader("FreeText8")) = False) Then Me.FreeText8 = CStr(oReader("FreeText8"))
                If (IsDBNull(oReader("FreeText9")) = False) Then Me.FreeText9 = CStr(oReader("FreeText9"))
                If (IsDBNull(oReader("FreeText10")) = False) Then Me.FreeText10 = CStr(oReader("FreeText10"))
                If (IsDBNull(oReader("FreeText11")) = False) Then Me.FreeText11 = CStr(oReader("FreeText11"))
                If (IsDBNull(oReader("FreeText12")) = False) Then Me.FreeText12 = CStr(oReader("FreeText12"))
                If (IsDBNull(oReader("FreeText13")) = False) Then Me.FreeText13 = CStr(oReader("FreeText13"))
                If (IsDBNull(oReader("FreeText14")) = False) Then Me.FreeText14 = CStr(oReader("FreeText14"))
                If (IsDBNull(oReader("FreeText15")) = False) Then Me.FreeText15 = CStr(oReader("FreeText15"))
                If (IsDBNull(oReader("FreeText16")) = False) Then Me.FreeText16 = CStr(oReader("FreeText16"))
                If (IsDBNull(oReader("FreeText17")) = False) Then Me.FreeText17 = CStr(oReader("FreeText17"))
                If (IsDBNull(oReader("FreeText18")) = False) Then Me.FreeText18 = CStr(oReader("FreeText18"))
                If (IsDBNull(oReader("FreeText19")) = False) Then Me.FreeText19 = CStr(oReader("FreeText19"))
                If (IsDBNull(oReader("FreeText20")) = False) Then Me.FreeText20 = CStr(oReader("FreeText20"))
                If (IsDBNull(oReader("DirectorNameandTitle")) = False) Then Me.DirectorNameandTitle = CStr(oReader("DirectorNameandTitle"))
                If (IsDBNull(oReader("DirectorPhone")) = False) Then Me.DirectorPhone = StringFormatting.MakeNumeric(CStr(oReader("DirectorPhone")))
                ' CDate converts PlanYear. A value that is not a date throws here and ends Load,
                ' with the earlier fields already set.
                If (IsDBNull(oReader("PlanYear")) = False) Then Me.PlanYear = CDate(oReader("PlanYear"))
                If (IsDBNull(oReader("OMBControlNumber")) = False) Then Me.OMBControlNumber = CStr(oReader("OMBControlNumber"))
                If (IsDBNull(oReader("ExpirationDate")) = False) Then Me.ExpirationDate = CDate(oReader("ExpirationDate"))


                ' The setters above added every non-default column to the change list. Clearing it
                ' here stops freshly loaded values from counting as changes, so HasChanges is
                ' False right after a successful Load.
                m_UpdateHash.Clear()
                ' The hash is taken after all fields are set and after the clear. This is the
                ' baseline that Update compares against before writing.
                m_OriginalHashCode = Me.ToString.GetHashCode
                ' On a successful Load, IsNew drops to False only after the change list is cleared
                ' and the baseline hash exists.
                m_bIsNew = False
                bRet = True
            End If

        Catch ex As Exception
            ' If ExecuteReader throws, the object is already cleared. If a column read throws, the
            ' fields read so far keep their new values and stay in the change list, so both
            ' HasChanges and IsNew are True.
            Throw (ex)
        Finally
            ' The reader is closed even when reading a column throws, e.g. when a missing column
            ' name or a failed CInt or CDate conversion ends Load part way.
            If (oReader Is Nothing = False) Then
                If (oReader.IsClosed = False) Then oReader.Close()
            End If
            oReader = Nothing
        End Try

        ' The caller learns whether a row existed only from this value and from IsNew.
        Return bRet
    End Function


    ''' <summary>
    ''' This text is also the input to the concurrency hash. A field left out of it is not covered
    ''' by the overwrite check. CStr on dates and booleans uses the current culture's rendering,
    ''' which is stable within one process.
    ''' </summary>
    Public Overrides Function ToString() As String
        ' The first line is constant, so it never decides whether two hashes match; only the field
        ' lines do.
        Dim sRet As New System.Text.StringBuilder("GARVADOR.Core::cSiteProfile" & Environment.NewLine)
        ' Each field line has its own label and ends with a newline. The same text moved from one
        ' field to another therefore gives a different rendering and a different hash.
        sRet.Append("ID: " & CStr(ID) & Environment.NewLine)
        ' String fields are concatenated directly, so a field holding Nothing renders the same as
        ' one holding "".
        sRet.Append("CenterName: " & Me.CenterName & Environment.NewLine)
        sRet.Append("Address: " & Me.Address & Environment.NewLine)
        sRet.Append("City: " & Me.City & Environment.NewLine)
        sRet.Append("StateID: " & CStr(Me.StateID) & Environment.NewLine)
        sRet.Append("ZipCode: " & Me.ZipCode & Environment.NewLine)
        sRet.Append("Zip9: " & Me.Zip9 & Environment.NewLine)
        ' Phone is rendered as held. GetLoadedFormHashCode puts it in MakeNumeric form before
        ' calling this method, so the stored hash matches what Load would produce.
        sRet.Append("Phone: " & Me.Phone & Environment.NewLine)
        sRet.Append("SizeofStaff: " & CStr(Me.SizeofStaff) & Environment.NewLine)
        sRet.Append("Mission: " & Me.Mission & Environment.NewLine)
        sRet.Append("FileServer: " & Me.FileServer & Environment.NewLine)
        sRet.Append("SiteCode: " & Me.SiteCode & Environment.NewLine)
        sRet.Append("email: " & Me.email & Environment.NewLine)
        sRet.Append("LogoFile: " & Me.LogoFile & Environment.NewLine)
        sRet.Append("Ques1A1A: " & Me.Ques1A1A & Environment.NewLine)
        sRet.Append("Ques1A1B: " & Me.Ques1A1B & Environment.NewLine)
        ' CStr of a Boolean gives True or False.
        sRet.Append("Ques1A1C: " & CStr(Me.Ques1A1C) & Environment.NewLine)
        sRet.Append("Ques1A2A: " & CStr(Me.Ques1A2A) & Environment.NewLine)
        sRet.Append("Ques1A2AOther: " & Me.Ques1A2AOther & Environment.NewLine)
        sRet.Append("Ques1A2B: " & CStr(Me.Ques1A2B) & Environment.NewLine)
        sRet.Append("Ques1A2C: " & CStr(Me.Ques1A2C) & Environment.NewLine)
        sRet.Append("Ques2A: " & CStr(Me.Ques2A) & Environment.NewLine)
        sRet.Append("Ques2B: " & CStr(Me.Ques2B) & Environment.NewLine)
        sRet.Append("Ques2C: " & CStr(Me.Ques2C) & Environment.NewLine)
        sRet.Append("Ques2D: " & CStr(Me.Ques2D) & Environment.NewLine)
        sRet.Append("Ques2E: " & CStr(Me.Ques2E) & Environment.NewLine)
        sRet.Append("Ques2F: " & CStr(Me.Ques2F) & Environment.NewLine)
        sRet.Append("Ques2G: " & CStr(Me.Ques2G) & Environment.NewLine)
        sRet.Append("Ques2H: " & CStr(Me.Ques2H) & Environment.NewLine)
        sRet.Append("Ques3A: " & CStr(Me.Ques3A) & Environment.NewLine)
        sRet.Append("Ques3B: " & CStr(Me.Ques3B) & Environment.NewLine)
        sRet.Append("Ques3C: " & CStr(Me.Ques3C) & Environment.NewLine)
        sRet.Append("Ques3D: " & CStr(Me.Ques3D) & Environment.NewLine)
        sRet.Append("Ques3E: " & CStr(Me.Ques3E) & Environment.NewLine)
        sRet.Append("Ques3F1: " & CStr(Me.Ques3F1) & Environment.NewLine)
        sRet.Append("Ques3F2: " & CStr(Me.Ques3F2) & Environment.NewLine)
        sRet.Append("Ques3F3: " & CStr(Me.Ques3F3) & Environment.NewLine)
        sRet.Append("Ques4A: " & CStr(Me.Ques4A) & Environment.NewLine)
        sRet.Append("Ques4B: " & CStr(Me.Ques4B) & Environment.NewLine)
        sRet.Append("Ques4C: " & CStr(Me.Ques4C) & Environment.NewLine)
        sRet.Append("Ques4D: " & CStr(Me.Ques4D) & Environment.NewLine)
        sRet.Append("Ques5A: " & CStr(Me.Ques5A) & Environment.NewLine)
        sRet.Append("Ques5B: " & CStr(Me.Ques5B) & Environment.NewLine)
        sRet.Append("FreeText1: " & Me.FreeText1 & Environment.NewLine)
        sRet.Append("FreeText2: " & Me.FreeText2 & Environment.NewLine)
        sRet.Append("FreeText3: " & Me.FreeText3 & Environment.NewLine)
        sRet.Append("FreeText4: " & Me.FreeText4 & Environment.NewLine)
        sRet.Append("FreeText5: " & Me.FreeText5 & Environment.NewLine)
        sRet.Append("FreeText6: " & Me.FreeText6 & Environment.NewLine)
        sRet.Append("FreeText7: " & Me.FreeText7 & Environment.NewLine)
        sRet.Append("FreeText8: " & Me.FreeText8 & Environment.NewLine)
        sRet.Append("FreeText9: " & Me.FreeText9 & Environment.NewLine)
        sRet.Append("FreeText10: " & Me.FreeText10 & Environment.NewLine)
        sRet.Append("FreeText11: " & Me.FreeText11 & Environment.NewLine)
        sRet.Append("FreeText12: " & Me.FreeText12 & Environment.NewLine)
        sRet.Append("FreeText13: " & Me.FreeText13 & Environment.NewLine)
        sRet.Append("FreeText14: " & Me.FreeText14 & Environment.NewLine)
        sRet.Append("FreeText15: " & Me.FreeText15 & Environment.NewLine)
        sRet.Append("FreeText16: " & Me.FreeText16 & Environment.NewLine)
        sRet.Append("FreeText17: " & Me.FreeText17 & Environment.NewLine)
        sRet.Append("FreeText18: " & Me.FreeText18 & Environment.NewLine)
        sRet.Append("FreeText19: " & Me.FreeText19 & Environment.NewLine)
        sRet.Append("FreeText20: " & Me.FreeText20 & Environment.NewLine)
        sRet.Append("DirectorNameandTitle: " & Me.DirectorNameandTitle & Environment.NewLine)
        sRet.Append("DirectorPhone: " & Me.DirectorPhone & Environment.NewLine)
        sRet.Append("PlanYear: " & CStr(Me.PlanYear) & Environment.NewLine)
        sRet.Append("OMBControlNumber: " & Me.OMBControlNumber & Environment.NewLine)
        sRet.Append("ExpirationDate: " & CStr(Me.ExpirationDate) & Environment.NewLine)
        ' State is not among the lines, so the concurrency check does not cover the States table.
        Return (sRet.ToString)
    End Function

    ''' <summary>
    ''' Fields are reset directly rather than through the properties, so Clear raises no change
    ''' events and adds nothing to the change list. m_OriginalHashCode returns to 0, so a cleared
    ''' object no longer matches the stored row.
    ''' </summary>
    Public Sub Clear()
        ' The Count test only skips clearing an empty table; the result is the same either way.
        If (m_UpdateHash.Count > 0) Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0
        ' ID returns to 0. A later Add takes a new value from ExecuteInsert, while Update never
        ' sets ID.
        m_iID = Nothing
        m_sCenterName = ""
        m_sAddress = ""
        m_sCity = ""
        m_iStateID = Nothing
        m_sZipCode = ""
        m_sZip9 = ""
        m_sPhone = ""
        m_iSizeofStaff = Nothing
        m_sMission = ""
        m_sFileServer = ""
        m_sSiteCode = ""
        m_semail = ""
        m_sLogoFile = ""
        m_sQues1A1A = ""
        m_sQues1A1B = ""
        m_bQues1A1C = Nothing
        m_bQues1A2A = Nothing
        m_sQues1A2AOther = ""
        m_bQues1A2B = Nothing
        m_bQues1A2C = Nothing
        m_bQues2A = Nothing
        m_bQues2B = Nothing
        m_bQues2C = Nothing
        m_bQues2D = Nothing
        m_bQues2E = Nothing
        m_bQues2F = Nothing
        m_bQues2G = Nothing
        m_bQues2H = Nothing
        m_bQues3A = Nothing
        m_bQues3B = Nothing
        m_bQues3C = Nothing
        m_bQues3D = Nothing
        m_bQues3E = Nothing
        m_bQues3F1 = Nothing
        m_bQues3F2 = Nothing
        m_bQues3F3 = Nothing
        m_bQues4A = Nothing
        m_bQues4B = Nothing
        m_bQues4C = Nothing
        m_bQues4D = Nothing
        m_bQues5A = Nothing
        m_bQues5B = Nothing
        m_sFreeText1 = ""
        m_sFreeText2 = ""
        m_sFreeText3 = ""
        m_sFreeText4 = ""
        m_sFreeText5 = ""
        m_sFreeText6 = ""
        m_sFreeText7 = ""
        m_sFreeText8 = ""
        m_sFreeText9 = ""
        m_sFreeText10 = ""
        m_sFreeText11 = ""
        m_sFreeText12 = ""
        m_sFreeText13 = ""
        m_sFreeText14 = ""
        m_sFreeText15 = ""
        m_sFreeText16 = ""
        m_sFreeText17 = ""
        m_sFreeText18 = ""
        m_sFreeText19 = ""
        m_sFreeText20 = ""
        m_sDirectorNameandTitle = ""
        m_sDirectorPhone = ""
        m_dPlanYear = Nothing
        m_sOMBControlNumber = ""
        m_dExpirationDate = Nothing

        ' Clear leaves the data client and event subscriptions untouched, so the object can be
        ' loaded again at once.
        m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Sends only the fields recorded in the change list. Returns False without touching the
    ''' database when nothing has changed. When CheckForDifferences is True, it first reloads the
    ''' row and throws if the row differs from the last known state.
    ''' </summary>
    Public Overloads Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean

        ' Stays False when there is nothing to send. Failures throw rather than return False.
        Dim bRet As Boolean = False


        ' With no pending changes, no SQL is issued and no concurrency check is made.
        If (Me.HasChanges = True) Then

            ' The copy is built on the same data client, so the check reads the same database the
            ' UPDATE will write to.
            If (CheckForDifferences = True) Then
                ' The copy has its own fields, change list and events. Its Load raises events only
                ' on the copy, so handlers attached to this object are not called by the check.
                Dim checkSiteProfile As New cSiteProfile(m_oDataClient)
                ' The fresh copy goes through the same Load, so Phone and DirectorPhone pass
                ' through MakeNumeric on both sides. If the table is empty, Load returns False and
                ' the copy stays cleared, so its hash is that of an all-default rendering. On an
                ' object never loaded or added, m_OriginalHashCode is still 0, which an
                ' all-default rendering practically never matches. Pass CheckForDifferences =
                ' False in that case.
                checkSiteProfile.Load()

                ' This is the check that refuses to overwrite someone else's change. The fresh
                ' copy's ToString text is hashed and compared with the hash taken at the last
                ' Load, Update or Add. Any field that differs in the database changes the rendered
                ' text, so a mismatch throws UnderlyingDataHasChangedException before any SQL is
                ' sent. String.GetHashCode is only compared within the same process, which holds
                ' here because m_OriginalHashCode lives only in memory.
                If (checkSiteProfile.ToString.GetHashCode <> m_OriginalHashCode) Then
                    ' At this point nothing has been written and the change list is intact. The
                    ' caller can call Load to take the stored row, which drops the pending
                    ' changes, or call Update again with CheckForDifferences False to write over
                    ' it.
                    Throw (New UnderlyingDataHasChangedException)
                End If
            End If


            Try
                ' The loop only reads the hashtable. Nothing is added or removed until it ends,
                ' which keeps the enumerator valid.
                Dim oEnumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                ' The statement has no WHERE clause, so every row in the table receives the SET
                ' list. This matches Load and Delete, which also treat the table as a single site
                ' profile row. Hashtable enumeration order is arbitrary, which only reorders the
                ' SET list.
                Dim sSQL As String = "UPDATE [Site Profile] SET "

                ' Each pass appends one Column = value pair, followed by a comma and a space.
                While (oEnumerator.MoveNext)
                    ' Booleans also pass IsNumeric, so they land here with the integers. CStr
                    ' writes them as the text True or False, and an integer as plain digits, e.g.
                    ' StateID 12 gives "StateID = 12, ". The String test keeps numeric-looking
                    ' text such as a zip code out of this branch, so it is still quoted below.
                    If (IsNumeric(oEnumerator.Value)) AndAlso Not (TypeOf oEnumerator.Value Is String) Then
                        ' Worked case: SizeofStaff set to 0 gives "SizeofStaff = 0, " rather than
                        ' null, and Ques2A set to True gives "Ques2A = True, ".
                        sSQL &= CStr(oEnumerator.Key) & " = " & CStr(oEnumerator.Value) & ", "
                    ElseIf (IsDate(oEnumerator.Value)) AndAlso Not (TypeOf oEnumerator.Value Is String) Then
                        ' Date = Nothing is DateTime.MinValue. A date set back to its default is
                        ' therefore written as null, matching Load, which leaves a null column at
                        ' that default.
                        If (oEnumerator.Value Is Nothing) OrElse (CDate(oEnumerator.Value) = Nothing) Then
                            sSQL &= CStr(oEnumerator.Key) & " = null, "
                        Else
                            ' FormatDate's result is inserted as it is, without Quote, so that
                            ' method alone decides how the date appears in the SQL.
                            sSQL &= CStr(oEnumerator.Key) & " = " & m_oDataClient.FormatDate(CDate(oEnumerator.Value)) & ", "
                        End If
                    Else
                        ' Only strings reach this branch, because the hash holds nothing but
                        ' strings, integers, booleans and dates. An empty string, or Nothing
                        ' (which VB compares equal to ""), is written as null. Load then reads the
                        ' null back as "", so the round trip keeps the value.
                        If ((CStr(oEnumerator.Key) = "Notes") AndAlso (CStr(oEnumerator.Value) = "")) OrElse ((TryCast(oEnumerator.Value, String) = String.Empty)) Then
                            sSQL &= CStr(oEnumerator.Key) & " = null, "
                        Else
                            ' Quote's result is inserted as it is. Strings are the only values
                            ' that pass through it.
                            sSQL &= CStr(oEnumerator.Key) & " = " & CDataClientBase.Quote(CStr(oEnumerator.Value)) & ", "
                        End If
                    End If
                End While

                ' This drops the trailing ", " left by the last entry, e.g. "SET City = 'X', "
                ' becomes "SET City = 'X'". It relies on at least one entry being present, which
                ' the HasChanges test above guarantees.
                sSQL = sSQL.Remove((sSQL.Length - 2), 2)

                ' All pending columns go out in one statement. The affected row count is not
                ' examined.
                m_oDataClient.ExecuteNonQuery(sSQL)

                ' The change list is cleared only after ExecuteNonQuery succeeds. If the statement
                ' throws, the pending changes survive and the call can be retried.
                m_UpdateHash.Clear()
                ' The baseline is rebuilt from the values just written, so a second Update in the
                ' same session compares against them.
                m_OriginalHashCode = GetLoadedFormHashCode()
                ' This also applies to an object that was never loaded. On an empty table the
                ' statement, which has no WHERE clause, matches no row, yet the call still returns
                ' True and IsNew becomes False.
                m_bIsNew = False

                bRet = True
            Catch e As Exception
                Throw (e)
            End Try
        End If

        ' True means the statement ran; False means no changes were pending.
        Return bRet
    End Function

    ''' <summary>
    ''' Deletes every row in the table, in line with the single-row treatment in Load and Update.
    ''' The object's fields, ID and change list are left as they were, and only IsNew is set back to
    ''' True. An Add after Delete will therefore insert the same values again.
    ''' </summary>
    Public Function Delete() As Boolean
        ' Returns True whenever the statement runs; failures throw instead of returning False.
        Dim bRet As Boolean = False

        Try
            ' The DELETE * form is the syntax used by the data provider behind this client.
            Dim sSQL As String = "DELETE * FROM [Site Profile] "

            ' After this, Load finds nothing and returns False. The baseline hash is kept, so a
            ' later checked Update compares it against a cleared copy and throws unless that
            ' baseline itself came from an all-default rendering.
            m_oDataClient.ExecuteNonQuery(sSQL)

            m_bIsNew = True
            bRet = True
        Catch e As Exception
            Throw (e)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Inserts every field as currently held, whether or not it is in the change list. Add checks
    ''' neither IsNew nor HasChanges.
    ''' </summary>
    Public Function Add() As Boolean
        ' Add returns True or throws; bRet is never left False on a normal return.
        Dim bRet As Boolean = False

        Try
            Dim sSQL As String

            ' ID is not in the column list; its value comes back from ExecuteInsert instead.
            sSQL = "INSERT INTO [Site Profile] "
            ' The column list must keep the same order and count as the VALUES list below. A
            ' column added here without a matching value shifts every following value into the
            ' wrong column.
            sSQL &= "(" & _
                    "CenterName, " & _
                    "Address, " & _
                    "City, " & _
                    "StateID, " & _
                    "ZipCode, " & _
                    "Zip9, " & _
                    "Phone, " & _
                    "SizeofStaff, " & _
                    "Mission, " & _
                    "FileServer, " & _
                    "SiteCode, " & _
                    "email, " & _
                    "LogoFile, " & _
                    "Ques1A1A, " & _
                    "Ques1A1B, " & _
                    "Ques1A1C, " & _
                    "Ques1A2A, " & _
                    "Ques1A2AOther, " & _
                    "Ques1A2B, " & _
                    "Ques1A2C, " & _
                    "Ques2A, " & _
                    "Ques2B, " & _
                    "Ques2C, " & _
                    "Ques2D, " & _
                    "Ques2E, " & _
                    "Ques2F, " & _
                    "Ques2G, " & _
                    "Ques2H, " & _
                    "Ques3A, " & _
                    "Ques3B, " & _
                    "Ques3C, " & _
                    "Ques3D, " & _
                    "Ques3E, " & _
                    "Ques3F1, " & _
                    "Ques3F2, " & _
                    "Ques3F3, " & _
                    "Ques4A, " & _
                    "Ques4B, " & _
                    "Ques4C, " & _
                    "Ques4D, " & _
                    "Ques5A, " & _
                    "Ques5B, " & _
                    "FreeText1, " & _
                    "FreeText2, " & _
                    "FreeText3, " & _
                    "FreeText4, " & _
                    "FreeText5, " & _
                    "FreeText6, " & _
                    "FreeText7, " & _
                    "FreeText8, " & _
                    "FreeText9, " & _
                    "FreeText10, " & _
                    "FreeText11, " & _
                    "FreeText12, " & _
                    "FreeText13, " & _
                    "FreeText14, " & _
                    "FreeText15, " & _
                    "FreeText16, " & _
                    "FreeText17, " & _
                    "FreeText18, " & _
                    "FreeText19, " & _
                    "FreeText20, " & _
                    "DirectorNameandTitle, " & _
                    "DirectorPhone, " & _
                    "PlanYear, " & _
                    "OMBControlNumber, " & _
                    "ExpirationDate, " & _
                    ""
            ' This removes the ", " after ExpirationDate, leaving the column list to be closed by
            ' ") VALUES (".
            sSQL = sSQL.Remove((sSQL.Length - 2), 2)

            ' Once this runs, the string ends in "... ExpirationDate) VALUES (", and the values
            ' follow in the same order as the names.
            sSQL &= ") VALUES ("
            ' Each value must stay in the same position as its column name above. Empty strings
            ' insert Null, because "" <> Nothing is False in VB. Integers equal to 0 insert Null,
            ' so a StateID or SizeofStaff of 0 is stored as Null, and Load reads that Null back as
            ' 0. A True flag is written as the text True and a False flag as 0. A date at
            ' DateTime.MinValue inserts Null. IIf evaluates both branches, so Quote and FormatDate
            ' run even when Null is chosen.
            sSQL = sSQL & _
                IIf(m_sCenterName <> Nothing, CDataClientBase.Quote(m_sCenterName), "Null") & ", " & _
                IIf(m_sAddress <> Nothing, CDataClientBase.Quote(m_sAddress), "Null") & ", " & _
                IIf(m_sCity <> Nothing, CDataClientBase.Quote(m_sCity), "Null") & ", " & _
                IIf(m_iStateID <> Nothing, m_iStateID, "Null") & ", " & _
                IIf(m_sZipCode <> Nothing, CDataClientBase.Quote(m_sZipCode), "Null") & ", " & _
                IIf(m_sZip9 <> Nothing, CDataClientBase.Quote(m_sZip9), "Null") & ", " & _
                IIf(m_sPhone <> Nothing, CDataClientBase.Quote(m_sPhone), "Null") & ", " & _
                IIf(m_iSizeofStaff <> Nothing, m_iSizeofStaff, "Null") & ", " & _
                IIf(m_sMission <> Nothing, CDataClientBase.Quote(m_sMission), "Null") & ", " & _
                IIf(m_sFileServer <> Nothing, CDataClientBase.Quote(m_sFileServer), "Null") & ", " & _
                IIf(m_sSiteCode <> Nothing, CDataClientBase.Quote(m_sSiteCode), "Null") & ", " & _
                IIf(m_semail <> Nothing, CDataClientBase.Quote(m_semail), "Null") & ", " & _
                IIf(m_sLogoFile <> Nothing, CDataClientBase.Quote(m_sLogoFile), "Null") & ", " & _
                IIf(m_sQues1A1A <> Nothing, CDataClientBase.Quote(m_sQues1A1A), "Null") & ", " & _
                IIf(m_sQues1A1B <> Nothing, CDataClientBase.Quote(m_sQues1A1B), "Null") & ", " & _
                IIf(m_bQues1A1C, m_bQues1A1C, "0") & ", " & _
                IIf(m_bQues1A2A, m_bQues1A2A, "0") & ", " & _
                IIf(m_sQues1A2AOther <> Nothing, CDataClientBase.Quote(m_sQues1A2AOther), "Null") & ", " & _
                IIf(m_bQues1A2B, m_bQues1A2B, "0") & ", " & _
                IIf(m_bQues1A2C, m_bQues1A2C, "0") & ", " & _
                IIf(m_bQues2A, m_bQues2A, "0") & ", " & _
                IIf(m_bQues2B, m_bQues2B, "0") & ", " & _
                IIf(m_bQues2C, m_bQues2C, "0") & ", " & _
                IIf(m_bQues2D, m_bQues2D, "0") & ", " & _
                IIf(m_bQues2E, m_bQues2E, "0") & ", " & _
                IIf(m_bQues2F, m_bQues2F, "0") & ", " & _
                IIf(m_bQues2G, m_bQues2G, "0") & ", " & _
                IIf(m_bQues2H, m_bQues2H, "0") & ", " & _
                IIf(m_bQues3A, m_bQues3A, "0") & ", " & _
                IIf(m_bQues3B, m_bQues3B, "0") & ", " & _
                IIf(m_bQues3C, m_bQues3C, "0") & ", " & _
                IIf(m_bQues3D, m_bQues3D, "0") & ", " & _
                IIf(m_bQues3E, m_bQues3E, "0") & ", " & _
                IIf(m_bQues3F1, m_bQues3F1, "0") & ", " & _
                IIf(m_bQues3F2, m_bQues3F2, "0") & ", " & _
                IIf(m_bQues3F3, m_bQues3F3, "0") & ", " & _
                IIf(m_bQues4A, m_bQues4A, "0") & ", " & _
                IIf(m_bQues4B, m_bQues4B, "0") & ", " & _
                IIf(m_bQues4C, m_bQues4C, "0") & ", " & _
                IIf(m_bQues4D, m_bQues4D, "0") & ", " & _
                IIf(m_bQues5A, m_bQues5A, "0") & ", " & _
                IIf(m_bQues5B, m_bQues5B, "0") & ", " & _
                IIf(m_sFreeText1 <> Nothing, CDataClientBase.Quote(m_sFreeText1), "Null") & ", " & _
                IIf(m_sFreeText2 <> Nothing, CDataClientBase.Quote(m_sFreeText2), "Null") & ", " & _
                IIf(m_sFreeText3 <> Nothing, CDataClientBase.Quote(m_sFreeText3), "Null") & ", " & _
                IIf(m_sFreeText4 <> Nothing, CDataClientBase.Quote(m_sFreeText4), "Null") & ", " & _
                IIf(m_sFreeText5 <> Nothing, CDataClientBase.Quote(m_sFreeText5), "Null") & ", " & _
                IIf(m_sFreeText6 <> Nothing, CDataClientBase.Quote(m_sFreeText6), "Null") & ", " & _
                IIf(m_sFreeText7 <> Nothing, CDataClientBase.Quote(m_sFreeText7), "Null") & ", " & _
                IIf(m_sFreeText8 <> Nothing, CDataClientBase.Quote(m_sFreeText8), "Null") & ", " & _
                IIf(m_sFreeText9 <> Nothing, CDataClientBase.Quote(m_sFreeText9), "Null") & ", " & _
                IIf(m_sFreeText10 <> Nothing, CDataClientBase.Quote(m_sFreeText10), "Null") & ", " & _
                IIf(m_sFreeText11 <> Nothing, CDataClientBase.Quote(m_sFreeText11), "Null") & ", " & _
                IIf(m_sFreeText12 <> Nothing, CDataClientBase.Quote(m_sFreeText12), "Null") & ", " & _
                IIf(m_sFreeText13 <> Nothing, CDataClientBase.Quote(m_sFreeText13), "Null") & ", " & _
                IIf(m_sFreeText14 <> Nothing, CDataClientBase.Quote(m_sFreeText14), "Null") & ", " & _
                IIf(m_sFreeText15 <> Nothing, CDataClientBase.Quote(m_sFreeText15), "Null") & ", " & _
                IIf(m_sFreeText16 <> Nothing, CDataClientBase.Quote(m_sFreeText16), "Null") & ", " & _
                IIf(m_sFreeText17 <> Nothing, CDataClientBase.Quote(m_sFreeText17), "Null") & ", " & _
                IIf(m_sFreeText18 <> Nothing, CDataClientBase.Quote(m_sFreeText18), "Null") & ", " & _
                IIf(m_sFreeText19 <> Nothing, CDataClientBase.Quote(m_sFreeText19), "Null") & ", " & _
                IIf(m_sFreeText20 <> Nothing, CDataClientBase.Quote(m_sFreeText20), "Null") & ", " & _
                IIf(m_sDirectorNameandTitle <> Nothing, CDataClientBase.Quote(m_sDirectorNameandTitle), "Null") & ", " & _
                IIf(m_sDirectorPhone <> Nothing, CDataClientBase.Quote(m_sDirectorPhone), "Null") & ", " & _
                IIf(m_dPlanYear <> Nothing, m_oDataClient.FormatDate(m_dPlanYear), "Null") & ", " & _
                IIf(m_sOMBControlNumber <> Nothing, CDataClientBase.Quote(m_sOMBControlNumber), "Null") & ", " & _
                IIf(m_dExpirationDate <> Nothing, m_oDataClient.FormatDate(m_dExpirationDate), "Null") & ", " & _
                ""
            ' This removes the ", " after the last value, before the closing parenthesis.
            sSQL = sSQL.Remove((sSQL.Length - 2), 2)

            ' Phone and DirectorPhone are inserted as held, not in MakeNumeric form.
            ' GetLoadedFormHashCode below brings the baseline into the form Load will read back.
            sSQL &= ")"

            ' The new ID is read back with the insert.
            m_iID = CInt(m_oDataClient.ExecuteInsert(sSQL))

            ' If ExecuteInsert or CInt throws, these lines are skipped, and IsNew, the change list
            ' and the baseline keep their earlier values.
            m_bIsNew = False
            m_UpdateHash.Clear()
            ' The hash is rebuilt after ID is set, because ToString includes ID. A later Update
            ' then compares the database against what was just inserted. Clearing the change list
            ' means the inserted values are not sent again by Update.
            m_OriginalHashCode = GetLoadedFormHashCode()
            bRet = True
        Catch e As Exception
            Throw (e)
        End Try

        Return (bRet)
    End Function

    ''' <summary>
    ''' Hashes ToString with Phone and DirectorPhone in the digits-only form that Load produces,
    ''' leaving the held values untouched.
    ''' </summary>
    Private Function GetLoadedFormHashCode() As Integer
        ' The held values are saved first so that Finally can restore them.
        Dim sPhone As String = m_sPhone
        Dim sDirectorPhone As String = m_sDirectorPhone
        Try
            ' The fields are changed directly, not through the setters, so no events fire and the
            ' change list is untouched. An empty phone skips MakeNumeric.
            If m_sPhone <> "" Then m_sPhone = StringFormatting.MakeNumeric(m_sPhone)
            If m_sDirectorPhone <> "" Then m_sDirectorPhone = StringFormatting.MakeNumeric(m_sDirectorPhone)
            ' The return value is computed before Finally runs. The hash therefore reflects the
            ' swapped-in phones, while the object ends up with its original ones.
            Return Me.ToString.GetHashCode
        Finally
            ' Restoring in Finally keeps the held values even if MakeNumeric or ToString throws.
            m_sPhone = sPhone
            m_sDirectorPhone = sDirectorPhone
        End Try
    End Function
End Class
