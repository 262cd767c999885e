' Holds one row of the [Outreach] table, keyed by HID, along with its linked staff and
' organization IDs, and writes changes back through a CDataClientBase. Each typed property setter
' stores a changed value, records it in m_UpdateHash under the column name Update will write, and
' raises that property's Changed event. Load fills the fields through those same setters, then
' empties m_UpdateHash and stores the ToString hash as a baseline. By default Update compares that
' baseline with a fresh load before it writes only the pending columns, while Add writes every
' column and takes the new HID. After each Add or Update, the cached Staff and Organizations
' tables, once read, are rewritten in full into the two junction tables.
Imports System.Text
Imports fenvibex.DataTools

''' <summary>
''' Callers drive the class through the IDatabaseObject members Load, Add, Update, Delete, ReLoad
''' and Clear. The constructor must run first because it creates m_UpdateHash, which every setter
''' and Clear use.
''' </summary>
Public Class cOutreach
    Implements IDatabaseObject

    ''' <summary>
    ''' One event per property. Each fires only after its setter stores a value that differs from
    ''' the held one, so loading a row raises events only for columns that differ from the cleared
    ''' defaults of False, 0 and empty text.
    ''' </summary>
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public Event ProjectIDChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event CommunityServiceIDChanged As EventHandler
    Public Event ATOutreachIDChanged As EventHandler
    Public Event HoursChanged As EventHandler
    Public Event OutreachNameChanged As EventHandler
    Public Event OutreachDateTimeChanged As EventHandler
    ''' <summary>
    ''' Raised together with OutreachDateTimeChanged by the OutreachDateTime setter, so a binding to
    ''' OutreachDateTimeObject also sees changes made through the typed property.
    ''' </summary>
    Public Event OutreachDateTimeObjectChanged As EventHandler
    Public Event ActType1Changed As EventHandler
    Public Event ActType2Changed As EventHandler
    Public Event ActType3Changed As EventHandler
    Public Event ActType4Changed As EventHandler
    Public Event ActType5Changed As EventHandler
    Public Event ActType6Changed As EventHandler
    Public Event CommEdChanged As EventHandler
    Public Event ActTypeOtherDescChanged As EventHandler
    Public Event RecurringActivityChanged As EventHandler
    Public Event NumberofAttendeesChanged As EventHandler
    Public Event SubArea1Changed As EventHandler
    Public Event SubArea2Changed As EventHandler
    Public Event SubArea3Changed As EventHandler
    Public Event SubArea4Changed As EventHandler
    Public Event SubArea5Changed As EventHandler
    Public Event SubArea6Changed As EventHandler
    Public Event SubArea7Changed As EventHandler
    Public Event SubArea8Changed As EventHandler
    Public Event SubArea9Changed As EventHandler
    Public Event SubArea10Changed As EventHandler
    Public Event SubAreaOtherChanged As EventHandler
    Public Event MaterialsDistributedChanged As EventHandler
    Public Event Dist1Changed As EventHandler
    Public Event Dist2Changed As EventHandler
    Public Event Dist3Changed As EventHandler
    Public Event DistOtherChanged As EventHandler
    Public Event PrimaryGroup1Changed As EventHandler
    Public Event PrimaryGroup2Changed As EventHandler
    Public Event PrimaryGroup3Changed As EventHandler
    Public Event PrimaryGroup4Changed As EventHandler
    Public Event PrimaryGroup5Changed As EventHandler
    Public Event PrimaryGroup6Changed As EventHandler
    Public Event PrimaryGroupOtherChanged As EventHandler
    Public Event NotableIndividualsChanged As EventHandler
    Public Event WhatQuestionChanged As EventHandler
    Public Event FollowUpChanged As EventHandler
    Public Event PartEvalAttChanged As EventHandler
    Public Event FilerAttChanged As EventHandler
    Public Event SignInSheetAttChanged As EventHandler
    Public Event AnyHandoutsChanged As EventHandler
    Public Event NumberofHandoutsChanged As EventHandler
    Public Event SystemsAdvocacyChanged As EventHandler
    Public Event TrainingChanged As EventHandler
    Public Event EducationalWkspChanged As EventHandler
    Public Event OutreachChanged As EventHandler
    Public Event ATChanged As EventHandler

    ''' <summary>
    ''' Hash of the ToString text, taken when the row was last loaded, added or updated. Update
    ''' compares it with a freshly loaded copy to detect edits made elsewhere, and Clear resets it
    ''' to zero.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Database key, read-only to callers and set only by Load, Add and Clear. Zero stands for no
    ''' row; ReLoad tests for it, and UpdateStaff and UpdateOrganizations skip any HID of zero or
    ''' below.
    ''' </summary>
    Private m_iHID As Int32 = Nothing
    ''' <summary>
    ''' Replica flags: Add sets rNew when m_bIsReplica is True, and Update sets rChange on a replica
    ''' whose rNew is False.
    ''' </summary>
    Private m_brNew As Boolean = Nothing
    Private m_brChange As Boolean = Nothing
    ''' <summary>
    ''' Nothing on a value type gives its default, so numbers start at 0, flags at False and the
    ''' date at DateTime.MinValue. Add later writes a 0 number as Null.
    ''' </summary>
    Private m_iProjectID As Int32 = Nothing
    Private m_iUserID As Int32 = Nothing
    Private m_iCommunityServiceID As Int32 = Nothing
    Private m_iATOutreachID As Int32 = Nothing
    Private m_dHours As [Decimal] = Nothing
    ''' <summary>
    ''' Text fields start as an empty string. Add and Update both write empty text as Null, because
    ''' VB string comparison treats "" and Nothing as equal.
    ''' </summary>
    Private m_sOutreachName As [String] = ""
    ''' <summary>
    ''' DateTime.MinValue means no date. OutreachDateTimeObject maps it to DBNull, and both Add and
    ''' Update write Null to OutreachDate and OutreachTime for it.
    ''' </summary>
    Private m_dOutreachDateTime As [DateTime] = Nothing
    Private m_bActType1 As Boolean = Nothing
    Private m_bActType2 As Boolean = Nothing
    Private m_bActType3 As Boolean = Nothing
    Private m_bActType4 As Boolean = Nothing
    Private m_bActType5 As Boolean = Nothing
    Private m_bActType6 As Boolean = Nothing
    Private m_bCommEd As Boolean = Nothing
    Private m_sActTypeOtherDesc As [String] = ""
    Private m_bRecurringActivity As Boolean = Nothing
    Private m_iNumberofAttendees As Int32 = Nothing
    Private m_bSubArea1 As Boolean = Nothing
    Private m_bSubArea2 As Boolean = Nothing
    Private m_bSubArea3 As Boolean = Nothing
    Private m_bSubArea4 As Boolean = Nothing
    Private m_bSubArea5 As Boolean = Nothing
    Private m_bSubArea6 As Boolean = Nothing
    Private m_bSubArea7 As Boolean = Nothing
    Private m_bSubArea8 As Boolean = Nothing
    Private m_bSubArea9 As Boolean = Nothing
    Private m_bSubArea10 As Boolean = Nothing
    Private m_sSubAreaOther As [String] = ""
    Private m_bMaterialsDistributed As Boolean = Nothing
    Private m_bDist1 As Boolean = Nothing
    Private m_bDist2 As Boolean = Nothing
    Private m_bDist3 As Boolean = Nothing
    Private m_sDistOther As [String] = ""
    Private m_bPrimaryGroup1 As Boolean = Nothing
    Private m_bPrimaryGroup2 As Boolean = Nothing
    Private m_bPrimaryGroup3 As Boolean = Nothing
    Private m_bPrimaryGroup4 As Boolean = Nothing
    Private m_bPrimaryGroup5 As Boolean = Nothing
    Private m_bPrimaryGroup6 As Boolean = Nothing
    Private m_sPrimaryGroupOther As [String] = ""
    Private m_sNotableIndividuals As [String] = ""
    Private m_sWhatQuestion As [String] = ""
    Private m_sFollowUp As [String] = ""
    Private m_bPartEvalAtt As Boolean = Nothing
    Private m_bFilerAtt As Boolean = Nothing
    Private m_bSignInSheetAtt As Boolean = Nothing
    Private m_bAnyHandouts As Boolean = Nothing
    Private m_iNumberofHandouts As Int32 = Nothing
    Private m_bSystemsAdvocacy As Boolean = Nothing
    Private m_bTraining As Boolean = Nothing
    Private m_bEducationalWksp As Boolean = Nothing
    Private m_bOutreach As Boolean = Nothing
    Private m_bAT As Boolean = Nothing
    ''' <summary>
    ''' Set once by the constructor and kept across Clear. It decides whether Add marks rNew and
    ''' Update marks rChange, and it is passed on to the copy that Update loads for its check.
    ''' </summary>
    Private m_bIsReplica As Boolean = Nothing

    ''' <summary>
    ''' Gives HID as the object's identity under IDatabaseObject. It stays 0 until Load or Add has
    ''' set a row.
    ''' </summary>
    ReadOnly Property UniqueIdentifier() As Int32 Implements IDatabaseObject.UniqueIdentifier
        Get
            Return Me.HID
        End Get
    End Property

    ''' <summary>
    ''' Re-reads the current row and discards unsaved edits and the pending column list. HID is
    ''' copied first because Clear resets m_iHID to 0. An object whose HID is 0 is left untouched.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        If Me.HID <> Nothing Then
            Dim iHID As Int32 = Me.HID
            Clear()
            Load(iHID)
        End If
    End Sub

    ''' <summary>
    ''' Hashes the ToString text, so two instances holding the same field values give the same
    ''' number, and Update relies on this to compare a fresh load with the stored baseline. A field
    ''' missing from ToString therefore takes no part in that comparison.
    ''' </summary>
    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return ToString.GetHashCode
    End Function

    ''' <summary>
    ''' The hash as a reload would see it. When the time was just written, the held time drops
    ''' its seconds too, because OutreachTime is stored without them.
    ''' </summary>
    Private Function StoredHashCode(ByVal bTimeWritten As Boolean) As Integer
        ' The truncation works on the field directly, so no event fires and m_UpdateHash gets no
        ' entry. For example, 09:15:45.5 becomes 09:15:00. DateTime.MinValue has zero ticks past
        ' the minute and is left unchanged.
        If bTimeWritten Then
            Me.m_dOutreachDateTime = Me.m_dOutreachDateTime.AddTicks(-(Me.m_dOutreachDateTime.Ticks Mod TimeSpan.TicksPerMinute))
        End If
        ' The hash is taken after the truncation so that it matches the text a reload of the
        ' written row would produce.
        Return Me.ToString.GetHashCode
    End Function

    ''' <summary>
    ''' Supplied by the constructor and used for every query. GetStaff and GetOrganizations return
    ''' early when it is Nothing, which leaves the cached tables as Nothing.
    ''' </summary>
    Private m_oDataClient As CDataClientBase
    ''' <summary>
    ''' Pending writes, mapping a key to its latest value. Keys are the names Update puts into its
    ''' SET clause, with two exceptions: OutreachDateTime becomes OutreachDate and OutreachTime, and
    ''' SystemsAdvocacy becomes [Systems Advocacy]. HasChanges is True while the table holds any
    ''' entry.
    ''' </summary>
    Private m_UpdateHash As Hashtable

    'Load from database
    Public ReadOnly Property HID() As Int32
        Get
            Return Me.m_iHID
        End Get
    End Property
    ''' <summary>
    ''' Setter pattern shared by the typed properties below. Nothing happens when the value is
    ''' unchanged; otherwise the field is set, the column's pending entry is added or overwritten,
    ''' and the event fires. Setting a value back to its loaded state leaves the entry in place, so
    ''' HasChanges stays True and Update still writes it.
    ''' </summary>
    Public Property rNew() As Boolean
        Get
            Return Me.m_brNew
        End Get
        Set(ByVal value As Boolean)
            If Me.m_brNew <> value Then
                Me.m_brNew = value
                ' ContainsKey is checked before Add because Hashtable.Add throws on a duplicate
                ' key. A second edit before Update just replaces the pending value, so only the
                ' last value is written.
                If m_UpdateHash.ContainsKey("rNew") Then
                    m_UpdateHash("rNew") = Me.m_brNew
                Else
                    m_UpdateHash.Add("rNew", Me.m_brNew)
                End If
                RaiseEvent rNewChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Update sets this to True on a replica whose rNew is False, before it builds the SQL, so the
    ''' flag is written along with the other pending columns.
    ''' </summary>
    Public Property rChange() As Boolean
        Get
            Return Me.m_brChange
        End Get
        Set(ByVal value As Boolean)
            If Me.m_brChange <> value Then
                Me.m_brChange = value
                If m_UpdateHash.ContainsKey("rChange") Then
                    m_UpdateHash("rChange") = Me.m_brChange
                Else
                    m_UpdateHash.Add("rChange", Me.m_brChange)
                End If
                RaiseEvent rChangeChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A ProjectID of 0 cannot be told apart from "not set". Add writes it as Null, but Update
    ''' writes 0 when the change to 0 was made through this setter.
    ''' </summary>
    Public Property ProjectID() As Int32
        Get
            Return Me.m_iProjectID
        End Get
        Set(ByVal value As Int32)
            If Me.m_iProjectID <> value Then
                Me.m_iProjectID = value
                If m_UpdateHash.ContainsKey("ProjectID") Then
                    m_UpdateHash("ProjectID") = Me.m_iProjectID
                Else
                    m_UpdateHash.Add("ProjectID", Me.m_iProjectID)
                End If
                RaiseEvent ProjectIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The constructor can seed this field directly from its optional argument, bypassing this
    ''' setter. The seeded value then raises no event and records no pending entry, but Add still
    ''' writes it, because Add reads fields rather than m_UpdateHash.
    ''' </summary>
    Public Property UserID() As Int32
        Get
            Return Me.m_iUserID
        End Get
        Set(ByVal value As Int32)
            If Me.m_iUserID <> value Then
                Me.m_iUserID = value
                If m_UpdateHash.ContainsKey("UserID") Then
                    m_UpdateHash("UserID") = Me.m_iUserID
                Else
                    m_UpdateHash.Add("UserID", Me.m_iUserID)
                End If
                RaiseEvent UserIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property CommunityServiceID() As Int32
        Get
            Return Me.m_iCommunityServiceID
        End Get
        Set(ByVal value As Int32)
            If Me.m_iCommunityServiceID <> value Then
                Me.m_iCommunityServiceID = value
                If m_UpdateHash.ContainsKey("CommunityServiceID") Then
                    m_UpdateHash("CommunityServiceID") = Me.m_iCommunityServiceID
                Else
                    m_UpdateHash.Add("CommunityServiceID", Me.m_iCommunityServiceID)
                End If
                RaiseEvent CommunityServiceIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ATOutreachID() As Int32
        Get
            Return Me.m_iATOutreachID
        End Get
        Set(ByVal value As Int32)
            If Me.m_iATOutreachID <> value Then
                Me.m_iATOutreachID = value
                If m_UpdateHash.ContainsKey("ATOutreachID") Then
                    m_UpdateHash("ATOutreachID") = Me.m_iATOutreachID
                Else
                    m_UpdateHash.Add("ATOutreachID", Me.m_iATOutreachID)
                End If
                RaiseEvent ATOutreachIDChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Both Add and Update write decimal values with the invariant culture. A value of 1.5
    ''' therefore goes into the SQL as 1.5 even where the current culture uses a decimal comma.
    ''' </summary>
    Public Property Hours() As [Decimal]
        Get
            Return Me.m_dHours
        End Get
        Set(ByVal value As [Decimal])
            If Me.m_dHours <> value Then
                Me.m_dHours = value
                If m_UpdateHash.ContainsKey("Hours") Then
                    m_UpdateHash("Hours") = Me.m_dHours
                Else
                    m_UpdateHash.Add("Hours", Me.m_dHours)
                End If
                RaiseEvent HoursChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' VB's &lt;&gt; on strings treats Nothing and "" as equal, so assigning Nothing to an empty
    ''' name changes nothing and records nothing. A name cleared from real text to Nothing or "" is
    ''' written as null by Update and as Null by Add.
    ''' </summary>
    Public Property OutreachName() As [String]
        Get
            Return Me.m_sOutreachName
        End Get
        Set(ByVal value As [String])
            If Me.m_sOutreachName <> value Then
                Me.m_sOutreachName = value
                If m_UpdateHash.ContainsKey("OutreachName") Then
                    m_UpdateHash("OutreachName") = Me.m_sOutreachName
                Else
                    m_UpdateHash.Add("OutreachName", Me.m_sOutreachName)
                End If
                RaiseEvent OutreachNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Holds date and time together, although the table keeps them in separate OutreachDate and
    ''' OutreachTime columns. The pending entry is keyed OutreachDateTime, and Update splits it into
    ''' those two columns.
    ''' </summary>
    Public Property OutreachDateTime() As [DateTime]
        Get
            Return Me.m_dOutreachDateTime
        End Get
        Set(ByVal value As [DateTime])
            ' DateTime comparison works on ticks, so two values only a fraction of a second apart
            ' count as a change and are recorded as pending.
            If Me.m_dOutreachDateTime <> value Then
                Me.m_dOutreachDateTime = value
                If m_UpdateHash.ContainsKey("OutreachDateTime") Then
                    m_UpdateHash("OutreachDateTime") = Me.m_dOutreachDateTime
                Else
                    m_UpdateHash.Add("OutreachDateTime", Me.m_dOutreachDateTime)
                End If
                RaiseEvent OutreachDateTimeChanged(Me, New EventArgs)
                RaiseEvent OutreachDateTimeObjectChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Object-typed view for data binding. DateTime.MinValue reads as DBNull.Value, and setting
    ''' DBNull clears the date through OutreachDateTime. Any value that is neither DBNull nor a
    ''' DateTime, such as a string, is ignored without error.
    ''' </summary>
    Public Property OutreachDateTimeObject() As Object
        Get
            If Me.m_dOutreachDateTime = Nothing Then
                Return DBNull.Value
            Else
                Return Me.m_dOutreachDateTime
            End If
        End Get
        Set(ByVal value As Object)
            If IsDBNull(value) Then
                Me.OutreachDateTime = Nothing
            ElseIf TypeOf (value) Is DateTime Then
                Me.OutreachDateTime = CType(value, DateTime)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Add writes a flag like this as the flag itself when True, which concatenates as True, and as
    ''' 0 when False. Update sends a changed flag through its numeric branch as True or False text.
    ''' </summary>
    Public Property ActType1() As Boolean
        Get
            Return Me.m_bActType1
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType1 <> value Then
                Me.m_bActType1 = value
                If m_UpdateHash.ContainsKey("ActType1") Then
                    m_UpdateHash("ActType1") = Me.m_bActType1
                Else
                    m_UpdateHash.Add("ActType1", Me.m_bActType1)
                End If
                RaiseEvent ActType1Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ActType2() As Boolean
        Get
            Return Me.m_bActType2
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType2 <> value Then
                Me.m_bActType2 = value
                If m_UpdateHash.ContainsKey("ActType2") Then
                    m_UpdateHash("ActType2") = Me.m_bActType2
                Else
                    m_UpdateHash.Add("ActType2", Me.m_bActType2)
                End If
                RaiseEvent ActType2Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ActType3() As Boolean
        Get
            Return Me.m_bActType3
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType3 <> value Then
                Me.m_bActType3 = value
                If m_UpdateHash.ContainsKey("ActType3") Then
                    m_UpdateHash("ActType3") = Me.m_bActType3
                Else
                    m_UpdateHash.Add("ActType3", Me.m_bActType3)
                End If
                RaiseEvent ActType3Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ActType4() As Boolean
        Get
            Return Me.m_bActType4
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType4 <> value Then
                Me.m_bActType4 = value
                If m_UpdateHash.ContainsKey("ActType4") Then
                    m_UpdateHash("ActType4") = Me.m_bActType4
                Else
                    m_UpdateHash.Add("ActType4", Me.m_bActType4)
                End If
                RaiseEvent ActType4Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ActType5() As Boolean
        Get
            Return Me.m_bActType5
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType5 <> value Then
                Me.m_bActType5 = value
                If m_UpdateHash.ContainsKey("ActType5") Then
                    m_UpdateHash("ActType5") = Me.m_bActType5
                Else
                    m_UpdateHash.Add("ActType5", Me.m_bActType5)
                End If
                RaiseEvent ActType5Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property ActType6() As Boolean
        Get
            Return Me.m_bActType6
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bActType6 <> value Then
                Me.m_bActType6 = value
                If m_UpdateHash.ContainsKey("ActType6") Then
                    m_UpdateHash("ActType6") = Me.m_bActType6
                Else
                    m_UpdateHash.Add("ActType6", Me.m_bActType6)
                End If
                RaiseEvent ActType6Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property CommEd() As Boolean
        Get
            Return Me.m_bCommEd
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bCommEd <> value Then
                Me.m_bCommEd = value
                If m_UpdateHash.ContainsKey("CommEd") Then
                    m_UpdateHash("CommEd") = Me.m_bCommEd
                Else
                    m_UpdateHash.Add("CommEd", Me.m_bCommEd)
                End If
                RaiseEvent CommEdChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text properties such as this one reach the SQL only through CDataClientBase.Quote, in Add
    ''' and in Update's last branch. A text that looks numeric, such as "12", still takes that
    ''' branch, because Update's numeric test excludes strings.
    ''' </summary>
    Public Property ActTypeOtherDesc() As [String]
        Get
            Return Me.m_sActTypeOtherDesc
        End Get
        Set(ByVal value As [String])
            If Me.m_sActTypeOtherDesc <> value Then
                Me.m_sActTypeOtherDesc = value
                If m_UpdateHash.ContainsKey("ActTypeOtherDesc") Then
                    m_UpdateHash("ActTypeOtherDesc") = Me.m_sActTypeOtherDesc
                Else
                    m_UpdateHash.Add("ActTypeOtherDesc", Me.m_sActTypeOtherDesc)
                End If
                RaiseEvent ActTypeOtherDescChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property RecurringActivity() As Boolean
        Get
            Return Me.m_bRecurringActivity
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bRecurringActivity <> value Then
                Me.m_bRecurringActivity = value
                If m_UpdateHash.ContainsKey("RecurringActivity") Then
                    m_UpdateHash("RecurringActivity") = Me.m_bRecurringActivity
                Else
                    m_UpdateHash.Add("RecurringActivity", Me.m_bRecurringActivity)
                End If
                RaiseEvent RecurringActivityChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' A count of 0 equals Nothing, so Add writes it as Null, while Update writes 0 after a change.
    ''' The stored value for zero attendees therefore depends on which call wrote it.
    ''' </summary>
    Public Property NumberofAttendees() As Int32
        Get
            Return Me.m_iNumberofAttendees
        End Get
        Set(ByVal value As Int32)
            If Me.m_iNumberofAttendees <> value Then
                Me.m_iNumberofAttendees = value
                If m_UpdateHash.ContainsKey("NumberofAttendees") Then
                    m_UpdateHash("NumberofAttendees") = Me.m_iNumberofAttendees
                Else
                    m_UpdateHash.Add("NumberofAttendees", Me.m_iNumberofAttendees)
                End If
                RaiseEvent NumberofAttendeesChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea1() As Boolean
        Get
            Return Me.m_bSubArea1
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea1 <> value Then
                Me.m_bSubArea1 = value
                ' Update puts the key string, not the property name, into the SQL, so the key must
                ' stay equal to the column name for the change to reach the right column.
                If m_UpdateHash.ContainsKey("SubArea1") Then
                    m_UpdateHash("SubArea1") = Me.m_bSubArea1
                Else
                    m_UpdateHash.Add("SubArea1", Me.m_bSubArea1)
                End If
                RaiseEvent SubArea1Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea2() As Boolean
        Get
            Return Me.m_bSubArea2
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea2 <> value Then
                Me.m_bSubArea2 = value
                If m_UpdateHash.ContainsKey("SubArea2") Then
                    m_UpdateHash("SubArea2") = Me.m_bSubArea2
                Else
                    m_UpdateHash.Add("SubArea2", Me.m_bSubArea2)
                End If
                RaiseEvent SubArea2Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea3() As Boolean
        Get
            Return Me.m_bSubArea3
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea3 <> value Then
                Me.m_bSubArea3 = value
                If m_UpdateHash.ContainsKey("SubArea3") Then
                    m_UpdateHash("SubArea3") = Me.m_bSubArea3
                Else
                    m_UpdateHash.Add("SubArea3", Me.m_bSubArea3)
                End If
                RaiseEvent SubArea3Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea4() As Boolean
        Get
            Return Me.m_bSubArea4
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea4 <> value Then
                Me.m_bSubArea4 = value
                If m_UpdateHash.ContainsKey("SubArea4") Then
                    m_UpdateHash("SubArea4") = Me.m_bSubArea4
                Else
                    m_UpdateHash.Add("SubArea4", Me.m_bSubArea4)
                End If
                RaiseEvent SubArea4Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea5() As Boolean
        Get
            Return Me.m_bSubArea5
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea5 <> value Then
                Me.m_bSubArea5 = value
                If m_UpdateHash.ContainsKey("SubArea5") Then
                    m_UpdateHash("SubArea5") = Me.m_bSubArea5
                Else
                    m_UpdateHash.Add("SubArea5", Me.m_bSubArea5)
                End If
                RaiseEvent SubArea5Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea6() As Boolean
        Get
            Return Me.m_bSubArea6
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea6 <> value Then
                Me.m_bSubArea6 = value
                If m_UpdateHash.ContainsKey("SubArea6") Then
                    m_UpdateHash("SubArea6") = Me.m_bSubArea6
                Else
                    m_UpdateHash.Add("SubArea6", Me.m_bSubArea6)
                End If
                RaiseEvent SubArea6Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea7() As Boolean
        Get
            Return Me.m_bSubArea7
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea7 <> value Then
                Me.m_bSubArea7 = value
                If m_UpdateHash.ContainsKey("SubArea7") Then
                    m_UpdateHash("SubArea7") = Me.m_bSubArea7
                Else
                    m_UpdateHash.Add("SubArea7", Me.m_bSubArea7)
                End If
                RaiseEvent SubArea7Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea8() As Boolean
        Get
            Return Me.m_bSubArea8
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea8 <> value Then
                Me.m_bSubArea8 = value
                If m_UpdateHash.ContainsKey("SubArea8") Then
                    m_UpdateHash("SubArea8") = Me.m_bSubArea8
                Else
                    m_UpdateHash.Add("SubArea8", Me.m_bSubArea8)
                End If
                RaiseEvent SubArea8Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea9() As Boolean
        Get
            Return Me.m_bSubArea9
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea9 <> value Then
                Me.m_bSubArea9 = value
                If m_UpdateHash.ContainsKey("SubArea9") Then
                    m_UpdateHash("SubArea9") = Me.m_bSubArea9
                Else
                    m_UpdateHash.Add("SubArea9", Me.m_bSubArea9)
                End If
                RaiseEvent SubArea9Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubArea10() As Boolean
        Get
            Return Me.m_bSubArea10
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSubArea10 <> value Then
                Me.m_bSubArea10 = value
                If m_UpdateHash.ContainsKey("SubArea10") Then
                    m_UpdateHash("SubArea10") = Me.m_bSubArea10
                Else
                    m_UpdateHash.Add("SubArea10", Me.m_bSubArea10)
                End If
                RaiseEvent SubArea10Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SubAreaOther() As [String]
        Get
            Return Me.m_sSubAreaOther
        End Get
        Set(ByVal value As [String])
            If Me.m_sSubAreaOther <> value Then
                Me.m_sSubAreaOther = value
                If m_UpdateHash.ContainsKey("SubAreaOther") Then
                    m_UpdateHash("SubAreaOther") = Me.m_sSubAreaOther
                Else
                    m_UpdateHash.Add("SubAreaOther", Me.m_sSubAreaOther)
                End If
                RaiseEvent SubAreaOtherChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property MaterialsDistributed() As Boolean
        Get
            Return Me.m_bMaterialsDistributed
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bMaterialsDistributed <> value Then
                Me.m_bMaterialsDistributed = value
                If m_UpdateHash.ContainsKey("MaterialsDistributed") Then
                    m_UpdateHash("MaterialsDistributed") = Me.m_bMaterialsDistributed
                Else
                    m_UpdateHash.Add("MaterialsDistributed", Me.m_bMaterialsDistributed)
                End If
                RaiseEvent MaterialsDistributedChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Dist1() As Boolean
        Get
            Return Me.m_bDist1
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bDist1 <> value Then
                Me.m_bDist1 = value
                If m_UpdateHash.ContainsKey("Dist1") Then
                    m_UpdateHash("Dist1") = Me.m_bDist1
                Else
                    m_UpdateHash.Add("Dist1", Me.m_bDist1)
                End If
                RaiseEvent Dist1Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Dist2() As Boolean
        Get
            Return Me.m_bDist2
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bDist2 <> value Then
                Me.m_bDist2 = value
                If m_UpdateHash.ContainsKey("Dist2") Then
                    m_UpdateHash("Dist2") = Me.m_bDist2
                Else
                    m_UpdateHash.Add("Dist2", Me.m_bDist2)
                End If
                RaiseEvent Dist2Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Dist3() As Boolean
        Get
            Return Me.m_bDist3
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bDist3 <> value Then
                Me.m_bDist3 = value
                If m_UpdateHash.ContainsKey("Dist3") Then
                    m_UpdateHash("Dist3") = Me.m_bDist3
                Else
                    m_UpdateHash.Add("Dist3", Me.m_bDist3)
                End If
                RaiseEvent Dist3Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property DistOther() As [String]
        Get
            Return Me.m_sDistOther
        End Get
        Set(ByVal value As [String])
            If Me.m_sDistOther <> value Then
                Me.m_sDistOther = value
                If m_UpdateHash.ContainsKey("DistOther") Then
                    m_UpdateHash("DistOther") = Me.m_sDistOther
                Else
                    m_UpdateHash.Add("DistOther", Me.m_sDistOther)
                End If
                RaiseEvent DistOtherChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup1() As Boolean
        Get
            Return Me.m_bPrimaryGroup1
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup1 <> value Then
                Me.m_bPrimaryGroup1 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup1") Then
                    m_UpdateHash("PrimaryGroup1") = Me.m_bPrimaryGroup1
                Else
                    m_UpdateHash.Add("PrimaryGroup1", Me.m_bPrimaryGroup1)
                End If
                RaiseEvent PrimaryGroup1Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup2() As Boolean
        Get
            Return Me.m_bPrimaryGroup2
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup2 <> value Then
                Me.m_bPrimaryGroup2 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup2") Then
                    m_UpdateHash("PrimaryGroup2") = Me.m_bPrimaryGroup2
                Else
                    m_UpdateHash.Add("PrimaryGroup2", Me.m_bPrimaryGroup2)
                End If
                RaiseEvent PrimaryGroup2Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup3() As Boolean
        Get
            Return Me.m_bPrimaryGroup3
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup3 <> value Then
                Me.m_bPrimaryGroup3 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup3") Then
                    m_UpdateHash("PrimaryGroup3") = Me.m_bPrimaryGroup3
                Else
                    m_UpdateHash.Add("PrimaryGroup3", Me.m_bPrimaryGroup3)
                End If
                RaiseEvent PrimaryGroup3Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup4() As Boolean
        Get
            Return Me.m_bPrimaryGroup4
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup4 <> value Then
                Me.m_bPrimaryGroup4 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup4") Then
                    m_UpdateHash("PrimaryGroup4") = Me.m_bPrimaryGroup4
                Else
                    m_UpdateHash.Add("PrimaryGroup4", Me.m_bPrimaryGroup4)
                End If
                RaiseEvent PrimaryGroup4Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup5() As Boolean
        Get
            Return Me.m_bPrimaryGroup5
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup5 <> value Then
                Me.m_bPrimaryGroup5 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup5") Then
                    m_UpdateHash("PrimaryGroup5") = Me.m_bPrimaryGroup5
                Else
                    m_UpdateHash.Add("PrimaryGroup5", Me.m_bPrimaryGroup5)
                End If
                RaiseEvent PrimaryGroup5Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroup6() As Boolean
        Get
            Return Me.m_bPrimaryGroup6
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPrimaryGroup6 <> value Then
                Me.m_bPrimaryGroup6 = value
                If m_UpdateHash.ContainsKey("PrimaryGroup6") Then
                    m_UpdateHash("PrimaryGroup6") = Me.m_bPrimaryGroup6
                Else
                    m_UpdateHash.Add("PrimaryGroup6", Me.m_bPrimaryGroup6)
                End If
                RaiseEvent PrimaryGroup6Changed(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PrimaryGroupOther() As [String]
        Get
            Return Me.m_sPrimaryGroupOther
        End Get
        Set(ByVal value As [String])
            If Me.m_sPrimaryGroupOther <> value Then
                Me.m_sPrimaryGroupOther = value
                If m_UpdateHash.ContainsKey("PrimaryGroupOther") Then
                    m_UpdateHash("PrimaryGroupOther") = Me.m_sPrimaryGroupOther
                Else
                    m_UpdateHash.Add("PrimaryGroupOther", Me.m_sPrimaryGroupOther)
                End If
                RaiseEvent PrimaryGroupOtherChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property NotableIndividuals() As [String]
        Get
            Return Me.m_sNotableIndividuals
        End Get
        Set(ByVal value As [String])
            If Me.m_sNotableIndividuals <> value Then
                Me.m_sNotableIndividuals = value
                If m_UpdateHash.ContainsKey("NotableIndividuals") Then
                    m_UpdateHash("NotableIndividuals") = Me.m_sNotableIndividuals
                Else
                    m_UpdateHash.Add("NotableIndividuals", Me.m_sNotableIndividuals)
                End If
                RaiseEvent NotableIndividualsChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property WhatQuestion() As [String]
        Get
            Return Me.m_sWhatQuestion
        End Get
        Set(ByVal value As [String])
            If Me.m_sWhatQuestion <> value Then
                Me.m_sWhatQuestion = value
                If m_UpdateHash.ContainsKey("WhatQuestion") Then
                    m_UpdateHash("WhatQuestion") = Me.m_sWhatQuestion
                Else
                    m_UpdateHash.Add("WhatQuestion", Me.m_sWhatQuestion)
                End If
                RaiseEvent WhatQuestionChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property FollowUp() As [String]
        Get
            Return Me.m_sFollowUp
        End Get
        Set(ByVal value As [String])
            If Me.m_sFollowUp <> value Then
                Me.m_sFollowUp = value
                If m_UpdateHash.ContainsKey("FollowUp") Then
                    m_UpdateHash("FollowUp") = Me.m_sFollowUp
                Else
                    m_UpdateHash.Add("FollowUp", Me.m_sFollowUp)
                End If
                RaiseEvent FollowUpChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property PartEvalAtt() As Boolean
        Get
            Return Me.m_bPartEvalAtt
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bPartEvalAtt <> value Then
                Me.m_bPartEvalAtt = value
                If m_UpdateHash.ContainsKey("PartEvalAtt") Then
                    m_UpdateHash("PartEvalAtt") = Me.m_bPartEvalAtt
                Else
                    m_UpdateHash.Add("PartEvalAtt", Me.m_bPartEvalAtt)
                End If
                RaiseEvent PartEvalAttChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property FilerAtt() As Boolean
        Get
            Return Me.m_bFilerAtt
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bFilerAtt <> value Then
                Me.m_bFilerAtt = value
                If m_UpdateHash.ContainsKey("FilerAtt") Then
                    m_UpdateHash("FilerAtt") = Me.m_bFilerAtt
                Else
                    m_UpdateHash.Add("FilerAtt", Me.m_bFilerAtt)
                End If
                RaiseEvent FilerAttChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property SignInSheetAtt() As Boolean
        Get
            Return Me.m_bSignInSheetAtt
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSignInSheetAtt <> value Then
                Me.m_bSignInSheetAtt = value
                If m_UpdateHash.ContainsKey("SignInSheetAtt") Then
                    m_UpdateHash("SignInSheetAtt") = Me.m_bSignInSheetAtt
                Else
                    m_UpdateHash.Add("SignInSheetAtt", Me.m_bSignInSheetAtt)
                End If
                RaiseEvent SignInSheetAttChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property AnyHandouts() As Boolean
        Get
            Return Me.m_bAnyHandouts
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bAnyHandouts <> value Then
                Me.m_bAnyHandouts = value
                If m_UpdateHash.ContainsKey("AnyHandouts") Then
                    m_UpdateHash("AnyHandouts") = Me.m_bAnyHandouts
                Else
                    m_UpdateHash.Add("AnyHandouts", Me.m_bAnyHandouts)
                End If
                RaiseEvent AnyHandoutsChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' No code shown ties this to AnyHandouts: neither setter touches the other, so a count can be
    ''' held while AnyHandouts is False.
    ''' </summary>
    Public Property NumberofHandouts() As Int32
        Get
            Return Me.m_iNumberofHandouts
        End Get
        Set(ByVal value As Int32)
            If Me.m_iNumberofHandouts <> value Then
                Me.m_iNumberofHandouts = value
                If m_UpdateHash.ContainsKey("NumberofHandouts") Then
                    m_UpdateHash("NumberofHandouts") = Me.m_iNumberofHandouts
                Else
                    m_UpdateHash.Add("NumberofHandouts", Me.m_iNumberofHandouts)
                End If
                RaiseEvent NumberofHandoutsChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The pending key is SystemsAdvocacy although the column is [Systems Advocacy]. Update's
    ''' numeric branch renames it, while Load and Add use the spaced column name directly.
    ''' </summary>
    Public Property SystemsAdvocacy() As Boolean
        Get
            Return Me.m_bSystemsAdvocacy
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bSystemsAdvocacy <> value Then
                Me.m_bSystemsAdvocacy = value
                If m_UpdateHash.ContainsKey("SystemsAdvocacy") Then
                    m_UpdateHash("SystemsAdvocacy") = Me.m_bSystemsAdvocacy
                Else
                    m_UpdateHash.Add("SystemsAdvocacy", Me.m_bSystemsAdvocacy)
                End If
                RaiseEvent SystemsAdvocacyChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Training() As Boolean
        Get
            Return Me.m_bTraining
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bTraining <> value Then
                Me.m_bTraining = value
                If m_UpdateHash.ContainsKey("Training") Then
                    m_UpdateHash("Training") = Me.m_bTraining
                Else
                    m_UpdateHash.Add("Training", Me.m_bTraining)
                End If
                RaiseEvent TrainingChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property EducationalWksp() As Boolean
        Get
            Return Me.m_bEducationalWksp
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bEducationalWksp <> value Then
                Me.m_bEducationalWksp = value
                If m_UpdateHash.ContainsKey("EducationalWksp") Then
                    m_UpdateHash("EducationalWksp") = Me.m_bEducationalWksp
                Else
                    m_UpdateHash.Add("EducationalWksp", Me.m_bEducationalWksp)
                End If
                RaiseEvent EducationalWkspChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    Public Property Outreach() As Boolean
        Get
            Return Me.m_bOutreach
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bOutreach <> value Then
                Me.m_bOutreach = value
                If m_UpdateHash.ContainsKey("Outreach") Then
                    m_UpdateHash("Outreach") = Me.m_bOutreach
                Else
                    m_UpdateHash.Add("Outreach", Me.m_bOutreach)
                End If
                RaiseEvent OutreachChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other keys, this one carries its brackets as "[AT]". Update copies keys verbatim
    ''' into the SET clause, so the bracketed form is what reaches the SQL, while Load reads the
    ''' column under the plain name AT.
    ''' </summary>
    Public Property AT() As Boolean
        Get
            Return Me.m_bAT
        End Get
        Set(ByVal value As Boolean)
            If Me.m_bAT <> value Then
                Me.m_bAT = value
                If m_UpdateHash.ContainsKey("[AT]") Then
                    m_UpdateHash("[AT]") = Me.m_bAT
                Else
                    m_UpdateHash.Add("[AT]", Me.m_bAT)
                End If
                RaiseEvent ATChanged(Me, New EventArgs)
            End If
        End Set
    End Property
    'Non-Load from database
    ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.isNew
        Get
            ' True after construction, Clear or Delete. It becomes False after a Load that found
            ' its row, after a successful Add, or after an Update that wrote pending changes.
            ' GetStaff and GetOrganizations use it to decide whether to query by HID.
            Return m_bIsNew
        End Get
    End Property
    ''' <summary>
    ''' The pending entry count is converted to Boolean, so any count above zero reads as True. It
    ''' does not look at the Staff or Organizations tables, whose edits Update saves whether or not
    ''' this is True.
    ''' </summary>
    ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            Return m_UpdateHash.Count
        End Get
    End Property
    Private m_bIsNew As Boolean

    Public Event StaffChanged As EventHandler
    ''' <summary>
    ''' Cache filled by GetStaff. It stays Nothing until Staff is read, and UpdateStaff writes
    ''' nothing while it is Nothing, so junction rows are rewritten only for objects whose Staff
    ''' table was fetched.
    ''' </summary>
    Private m_dsStaff As DataSet

    Public Event OrganizationsChanged As EventHandler
    ''' <summary>
    ''' Same lifecycle as m_dsStaff, but for the Organization-Outreach Junction and its
    ''' OrganizationID values.
    ''' </summary>
    Private m_dsOrganizations As DataSet

    ''' <summary>
    ''' Loads the linked user IDs on first access and hands out the cached DataTable itself. Rows a
    ''' caller adds or removes in it are what UpdateStaff saves on the next Add or Update. The cache
    ''' is replaced after each save, so an earlier reference belongs to the old, disposed DataSet;
    ''' StaffChanged marks the swap.
    ''' </summary>
    Public ReadOnly Property Staff() As DataTable
        Get
            ' The cache is refilled only when it is empty. A table already handed out stays the
            ' cache, with any unsaved edits, until a save refreshes it; Clear does not reset it.
            If m_dsStaff Is Nothing OrElse m_dsStaff.Tables.Count = 0 Then
                GetStaff()
            End If
            ' Checked again because GetStaff leaves m_dsStaff as Nothing when there is no data
            ' client, and in that case the property returns Nothing.
            If m_dsStaff IsNot Nothing AndAlso m_dsStaff.Tables.Count > 0 Then
                Return m_dsStaff.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as Staff, holding OrganizationID values. OrganizationsChanged fires
    ''' whenever the cache is replaced.
    ''' </summary>
    Public ReadOnly Property Organizations() As DataTable
        Get
            If m_dsOrganizations Is Nothing OrElse m_dsOrganizations.Tables.Count = 0 Then
                GetOrganizations()
            End If
            If m_dsOrganizations IsNot Nothing AndAlso m_dsOrganizations.Tables.Count > 0 Then
                Return m_dsOrganizations.Tables(0)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Builds an unsaved record: IsNew is True and HID stays 0 until Add. The optional user and
    ''' date go straight into the fields, so they are not pending changes and raise no events, yet
    ''' Add still inserts them. A UserID of 0 or a date of DateTime.MinValue has the same effect as
    ''' leaving the argument out.
    ''' </summary>
    Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean, Optional ByVal _UserID As Int32 = 0, Optional ByVal _DefaultOutreachDate As DateTime = Nothing)
        m_oDataClient = _oDataClient
        ' Must be created before any property is set, because every setter and Clear use it.
        m_UpdateHash = New Hashtable
        m_bIsReplica = _bIsReplica

        If _UserID <> Nothing Then
            Me.m_iUserID = _UserID
        End If
        Me.m_bIsNew = True
        If _DefaultOutreachDate <> Nothing Then
            Me.m_dOutreachDateTime = _DefaultOutreachDate
        End If
    End Sub
    ''' <summary>
    ''' Replaces the whole state with the row whose HID matches. Columns are applied through the
    ''' property setters, which fills m_UpdateHash and raises events along the way. Emptying the
    ''' table afterwards and taking the hash baseline is what makes a freshly loaded object report
    ''' no changes. Errors are rethrown after the reader is closed.
    ''' </summary>
    Public Function Load(ByVal _HID As Int32) As Boolean Implements IDatabaseObject.Load
        Dim result As Boolean = False

        Dim strSQL As String
        Dim DR As System.Data.IDataReader = Nothing

        Try
            Clear()
            strSQL = "SELECT * FROM [Outreach] WHERE HID = " & _HID
            DR = m_oDataClient.ExecuteReader(strSQL)

            ' Only the first row returned is applied. When no row matches, the object stays
            ' cleared, IsNew stays True and the function returns False.
            If DR.Read() Then
                ' HID has no setter, so it is written to the field directly and never appears in
                ' m_UpdateHash.
                If Not IsDBNull(DR.Item("HID")) Then Me.m_iHID = DR.Item("HID")
                ' DBNull columns are skipped and keep the cleared default, so a null flag reads as
                ' False and a null number as 0.
                If Not IsDBNull(DR.Item("rNew")) Then Me.rNew = CType(DR.Item("rNew"), Boolean)
                If Not IsDBNull(DR.Item("rChange")) Then Me.rChange = CType(DR.Item("rChange"), Boolean)
                If Not IsDBNull(DR.Item("ProjectID")) Then Me.ProjectID = CType(DR.Item("ProjectID"), Int32)
                If Not IsDBNull(DR.Item("UserID")) Then Me.UserID = CType(DR.Item("UserID"), Int32)
                If Not IsDBNull(DR.Item("CommunityServiceID")) Then Me.CommunityServiceID = CType(DR.Item("CommunityServiceID"), Int32)
                If Not IsDBNull(DR.Item("ATOutreachID")) Then Me.ATOutreachID = CType(DR.Item("ATOutreachID"), Int32)
                If Not IsDBNull(DR.Item("Hours")) Then Me.Hours = CType(DR.Item("Hours"), [Decimal])
                If Not IsDBNull(DR.Item("OutreachName")) Then Me.OutreachName = CType(DR.Item("OutreachName"), [String])
                ' OutreachDate supplies the date part and OutreachTime the clock time, and the two
                ' are merged into OutreachDateTime. If OutreachDate is null or not a date, the
                ' time is ignored and OutreachDateTime stays at DateTime.MinValue.
                If Not IsDBNull(DR.Item("OutreachDate")) Then
                    If IsDate(DR.Item("OutreachDate")) Then
                        Dim dtmOutreachDate As DateTime = Convert.ToDateTime(DR.Item("OutreachDate"))
                        ' Drops any time portion stored with the date, so a date value carrying
                        ' 08:00 still starts from midnight before OutreachTime is added.
                        dtmOutreachDate = New DateTime(dtmOutreachDate.Year, dtmOutreachDate.Month, dtmOutreachDate.Day, 0, 0, 0)
                        If Not IsDBNull(DR.Item("OutreachTime")) Then
                            Dim dtmOutreachTime As DateTime = Nothing
                            ' A time that cannot be converted leaves dtmOutreachTime at
                            ' DateTime.MinValue. The record then keeps the date at midnight
                            ' instead of failing the load.
                            Try
                                dtmOutreachTime = Convert.ToDateTime(DR.Item("OutreachTime"))
                            Catch
                            End Try
                            If dtmOutreachTime <> Nothing Then
                                ' Only the hour, minute and second are taken from OutreachTime,
                                ' and its own date part is discarded. For example, a stored time
                                ' of 14:05 added to the date gives that date at 14:05:00.
                                Dim dtmTemp As DateTime = dtmOutreachDate.AddHours(dtmOutreachTime.Hour)
                                dtmTemp = dtmTemp.AddMinutes(dtmOutreachTime.Minute)
                                dtmOutreachDate = dtmTemp.AddSeconds(dtmOutreachTime.Second)
                            End If
                        End If
                        ' The property is set once, after the merge, so OutreachDateTimeChanged
                        ' fires a single time for the combined value.
                        Me.OutreachDateTime = dtmOutreachDate
                    End If
                End If
                If Not IsDBNull(DR.Item("ActType1")) Then Me.ActType1 = CType(DR.Item("ActType1"), Boolean)
                If Not IsDBNull(DR.Item("ActType2")) Then Me.ActType2 = CType(DR.Item("ActType2"), Boolean)
                If Not IsDBNull(DR.Item("ActType3")) Then Me.ActType3 = CType(DR.Item("ActType3"), Boolean)
                If Not IsDBNull(DR.Item("ActType4")) Then Me.ActType4 = CType(DR.Item("ActType4"), Boolean)
                If Not IsDBNull(DR.Item("ActType5")) Then Me.ActType5 = CType(DR.Item("ActType5"), Boolean)
                If Not IsDBNull(DR.Item("ActType6")) Then Me.ActType6 = CType(DR.Item("ActType6"), Boolean)
                If Not IsDBNull(DR.Item("CommEd")) Then Me.CommEd = CType(DR.Item("CommEd"), Boolean)
                If Not IsDBNull(DR.Item("ActTypeOtherDesc")) Then Me.ActTypeOtherDesc = CType(DR.Item("ActTypeOtherDesc"), [String])
                If Not IsDBNull(DR.Item("RecurringActivity")) Then Me.RecurringActivity = CType(DR.Item("RecurringActivity"), Boolean)
                If Not IsDBNull(DR.Item("NumberofAttendees")) Then Me.NumberofAttendees = CType(DR.Item("NumberofAttendees"), Int32)
                If Not IsDBNull(DR.Item("SubArea1")) Then Me.SubArea1 = CType(DR.Item("SubArea1"), Boolean)
                If Not IsDBNull(DR.Item("SubArea2")) Then Me.SubArea2 = CType(DR.Item("SubArea2"), Boolean)
                If Not IsDBNull(DR.Item("SubArea3")) Then Me.SubArea3 = CType(DR.Item("SubArea3"), Boolean)
                If Not IsDBNull(DR.Item("SubArea4")) Then Me.SubArea4 = CType(DR.Item("SubArea4"), Boolean)
                If Not IsDBNull(DR.Item("SubArea5")) Then Me.SubArea5 = CType(DR.Item("SubArea5"), Boolean)
                If Not IsDBNull(DR.Item("SubArea6")) Then Me.SubArea6 = CType(DR.Item("SubArea6"), Boolean)
                If Not IsDBNull(DR.Item("SubArea7")) Then Me.SubArea7 = CType(DR.Item("SubArea7"), Boolean)
                If Not IsDBNull(DR.Item("SubArea8")) Then Me.SubArea8 = CType(DR.Item("SubArea8"), Boolean)
                If Not IsDBNull(DR.Item("SubArea9")) Then Me.SubArea9 = CType(DR.Item("SubArea9"), Boolean)
                If Not IsDBNull(DR.Item("SubArea10")) Then Me.SubArea10 = CType(DR.Item("SubArea10"), Boolean)
                If Not IsDBNull(DR.Item("SubAreaOther")) Then Me.SubAreaOther = CType(DR.Item("SubAreaOther"), [String])
                If Not IsDBNull(DR.Item("MaterialsDistributed")) Then Me.MaterialsDistributed = CType(DR.Item("MaterialsDistributed"), Boolean)
                If Not IsDBNull(DR.Item("Dist1")) Then Me.Dist1 = CType(DR.Item("Dist1"), Boolean)
                If Not IsDBNull(DR.Item("Dist2")) Then Me.Dist2 = CType(DR.Item("Dist2"), Boolean)
                If Not IsDBNull(DR.Item("Dist3")) Then Me.Dist3 = CType(DR.Item("Dist3"), Boolean)
                If Not IsDBNull(DR.Item("DistOther")) Then Me.DistOther = CType(DR.Item("DistOther"), [String])
                If Not IsDBNull(DR.Item("PrimaryGroup1")) Then Me.PrimaryGroup1 = CType(DR.Item("PrimaryGroup1"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroup2")) Then Me.PrimaryGroup2 = CType(DR.Item("PrimaryGroup2"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroup3")) Then Me.PrimaryGroup3 = CType(DR.Item("PrimaryGroup3"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroup4")) Then Me.PrimaryGroup4 = CType(DR.Item("PrimaryGroup4"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroup5")) Then Me.PrimaryGroup5 = CType(DR.Item("PrimaryGroup5"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroup6")) Then Me.PrimaryGroup6 = CType(DR.Item("PrimaryGroup6"), Boolean)
                If Not IsDBNull(DR.Item("PrimaryGroupOther")) Then Me.PrimaryGroupOther = CType(DR.Item("PrimaryGroupOther"), [String])
                If Not IsDBNull(DR.Item("NotableIndividuals")) Then Me.NotableIndividuals = CType(DR.Item("NotableIndividuals"), [String])
                If Not IsDBNull(DR.Item("WhatQuestion")) Then Me.WhatQuestion = CType(DR.Item("WhatQuestion"), [String])
                If Not IsDBNull(DR.Item("FollowUp")) Then Me.FollowUp = CType(DR.Item("FollowUp"), [String])
                If Not IsDBNull(DR.Item("PartEvalAtt")) Then Me.PartEvalAtt = CType(DR.Item("PartEvalAtt"), Boolean)
                If Not IsDBNull(DR.Item("FilerAtt")) Then Me.FilerAtt = CType(DR.Item("FilerAtt"), Boolean)
                If Not IsDBNull(DR.Item("SignInSheetAtt")) Then Me.SignInSheetAtt = CType(DR.Item("SignInSheetAtt"), Boolean)
                If Not IsDBNull(DR.Item("AnyHandouts")) Then Me.AnyHandouts = CType(DR.Item("AnyHandouts"), Boolean)
                If Not IsDBNull(DR.Item("NumberofHandouts")) Then Me.NumberofHandouts = CType(DR.Item("NumberofHandouts"), Int32)
                If Not IsDBNull(DR.Item("Systems Advocacy")) Then Me.SystemsAdvocacy = CType(DR.Item("Systems Advocacy"), Boolean)
                If Not IsDBNull(DR.Item("Training")) Then Me.Training = CType(DR.Item("Training"), Boolean)
                If Not IsDBNull(DR.Item("EducationalWksp")) Then Me.EducationalWksp = CType(DR.Item("EducationalWksp"), Boolean)
                If Not IsDBNull(DR.Item("Outreach")) Then Me.Outreach = CType(DR.Item("Outreach"), Boolean)
                If Not IsDBNull(DR.Item("AT")) Then Me.AT = CType(DR.Item("AT"), Boolean)

                ' Clearing undoes the pending entries the setters above just added. Without it, a
                ' freshly loaded object would report HasChanges, and Update would rewrite every
                ' non-default column.
                m_UpdateHash.Clear()
                ' Baseline for Update's concurrency check. It is taken from the merged date with
                ' its seconds, which is the same text that a later load of the unchanged row
                ' produces.
                Me.m_OriginalHashCode = Me.ToString.GetHashCode
                Me.m_bIsNew = False
                result = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' The reader is closed whether or not reading succeeded, including when no row was
            ' found.
            If DR IsNot Nothing AndAlso Not DR.IsClosed Then
                DR.Close()
            End If
            DR = Nothing
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Builds one labelled line per field after a header line. Besides diagnostics, this text feeds
    ''' GetHashCode and StoredHashCode, so Update's concurrency check sees exactly the fields listed
    ''' here. An edit made elsewhere to a field left out of this list would go undetected.
    ''' </summary>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString
        Dim strAns As New StringBuilder("GARVADOR.Core::cOutreach" & Environment.NewLine)
        strAns.Append("HID: " & HID & Environment.NewLine)
        strAns.Append("rNew: " & rNew & Environment.NewLine)
        strAns.Append("rChange: " & rChange & Environment.NewLine)
        strAns.Append("ProjectID: " & ProjectID & Environment.NewLine)
        strAns.Append("UserID: " & UserID & Environment.NewLine)
        strAns.Append("CommunityServiceID: " & CommunityServiceID & Environment.NewLine)
        strAns.Append("ATOutreachID: " & ATOutreachID & Environment.NewLine)
        strAns.Append("Hours: " & Hours & Environment.NewLine)
        strAns.Append("OutreachName: " & OutreachName & Environment.NewLine)
        ' Any difference in the held time that shows in this line changes the hash. That is why
        ' StoredHashCode drops the seconds that the stored time lacks.
        strAns.Append("OutreachDateTime: " & OutreachDateTime & Environment.NewLine)
        strAns.Append("ActType1: " & ActType1 & Environment.NewLine)
        strAns.Append("ActType2: " & ActType2 & Environment.NewLine)
        strAns.Append("ActType3: " & ActType3 & Environment.NewLine)
        strAns.Append("ActType4: " & ActType4 & Environment.NewLine)
        strAns.Append("ActType5: " & ActType5 & Environment.NewLine)
        strAns.Append("ActType6: " & ActType6 & Environment.NewLine)
        strAns.Append("CommEd: " & CommEd & Environment.NewLine)
        strAns.Append("ActTypeOtherDesc: " & ActTypeOtherDesc & Environment.NewLine)
        strAns.Append("RecurringActivity: " & RecurringActivity & Environment.NewLine)
        strAns.Append("NumberofAttendees: " & NumberofAttendees & Environment.NewLine)
        strAns.Append("SubArea1: " & SubArea1 & Environment.NewLine)
        strAns.Append("SubArea2: " & SubArea2 & Environment.NewLine)
        strAns.Append("SubArea3: " & SubArea3 & Environment.NewLine)
        strAns.Append("SubArea4: " & SubArea4 & Environment.NewLine)
        strAns.Append("SubArea5: " & SubArea5 & Environment.NewLine)
        strAns.Append("SubArea6: " & SubArea6 & Environment.NewLine)
        strAns.Append("SubArea7: " & SubArea7 & Environment.NewLine)
        strAns.Append("SubArea8: " & SubArea8 & Environment.NewLine)
        strAns.Append("SubArea9: " & SubArea9 & Environment.NewLine)
        strAns.Append("SubArea10: " & SubArea10 & Environment.NewLine)
        strAns.Append("SubAreaOther: " & SubAreaOther & Environment.NewLine)
        strAns.Append("MaterialsDistributed: " & MaterialsDistributed & Environment.NewLine)
        strAns.Append("Dist1: " & Dist1 & Environment.NewLine)
        strAns.Append("Dist2: " & Dist2 & Environment.NewLine)
        strAns.Append("Dist3: " & Dist3 & Environment.NewLine)
        strAns.Append("DistOther: " & DistOther & Environment.NewLine)
        strAns.Append("PrimaryGroup1: " & PrimaryGroup1 & Environment.NewLine)
        strAns.Append("PrimaryGroup2: " & PrimaryGroup2 & Environment.NewLine)
        strAns.Append("PrimaryGroup3: " & PrimaryGroup3 & Environment.NewLine)
        strAns.Append("PrimaryGroup4: " & PrimaryGroup4 & Environment.NewLine)
        strAns.Append("PrimaryGroup5: " & PrimaryGroup5 & Environment.NewLine)
        strAns.Append("PrimaryGroup6: " & PrimaryGroup6 & Environment.NewLine)
        strAns.Append("PrimaryGroupOther: " & PrimaryGroupOther & Environment.NewLine)
        strAns.Append("NotableIndividuals: " & NotableIndividuals & Environment.NewLine)
        strAns.Append("WhatQuestion: " & WhatQuestion & Environment.NewLine)
        strAns.Append("FollowUp: " & FollowUp & Environment.NewLine)
        strAns.Append("PartEvalAtt: " & PartEvalAtt & Environment.NewLine)
        strAns.Append("FilerAtt: " & FilerAtt & Environment.NewLine)
        strAns.Append("SignInSheetAtt: " & SignInSheetAtt & Environment.NewLine)
        strAns.Append("AnyHandouts: " & AnyHandouts & Environment.NewLine)
        strAns.Append("NumberofHandouts: " & NumberofHandouts & Environment.NewLine)
        ' The label affects only this text and its hash, not any SQL.
        strAns.Append("[Systems Advocacy]: " & SystemsAdvocacy & Environment.NewLine)
        strAns.Append("Training: " & Training & Environment.NewLine)
        strAns.Append("EducationalWksp: " & EducationalWksp & Environment.NewLine)
        strAns.Append("Outreach: " & Outreach & Environment.NewLine)
        strAns.Append("AT: " & AT & Environment.NewLine)

        Return strAns.ToString
    End Function
    ''' <summary>
    ''' Resets every mapped field to its initial default, drops pending changes and the hash
    ''' baseline, and marks the object new. It leaves the data client, the replica flag and the
    ''' cached Staff and Organizations tables in place, so cached tables from the previous record
    ''' survive a Clear.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If
        ' Zero here means no baseline. Load or Add sets a new one.
        Me.m_OriginalHashCode = Nothing
        Me.m_iHID = Nothing
        Me.m_brNew = Nothing
        Me.m_brChange = Nothing
        Me.m_iProjectID = Nothing
        Me.m_iUserID = Nothing
        Me.m_iCommunityServiceID = Nothing
        Me.m_iATOutreachID = Nothing
        Me.m_dHours = Nothing
        Me.m_sOutreachName = ""
        Me.m_dOutreachDateTime = Nothing
        Me.m_bActType1 = Nothing
        Me.m_bActType2 = Nothing
        Me.m_bActType3 = Nothing
        Me.m_bActType4 = Nothing
        Me.m_bActType5 = Nothing
        Me.m_bActType6 = Nothing
        Me.m_bCommEd = Nothing
        Me.m_sActTypeOtherDesc = ""
        Me.m_bRecurringActivity = Nothing
        Me.m_iNumberofAttendees = Nothing
        Me.m_bSubArea1 = Nothing
        Me.m_bSubArea2 = Nothing
        Me.m_bSubArea3 = Nothing
        Me.m_bSubArea4 = Nothing
        Me.m_bSubArea5 = Nothing
        Me.m_bSubArea6 = Nothing
        Me.m_bSubArea7 = Nothing
        Me.m_bSubArea8 = Nothing
        Me.m_bSubArea9 = Nothing
        Me.m_bSubArea10 = Nothing
        Me.m_sSubAreaOther = ""
        Me.m_bMaterialsDistributed = Nothing
        Me.m_bDist1 = Nothing
        Me.m_bDist2 = Nothing
        Me.m_bDist3 = Nothing
        Me.m_sDistOther = ""
        Me.m_bPrimaryGroup1 = Nothing
        Me.m_bPrimaryGroup2 = Nothing
        Me.m_bPrimaryGroup3 = Nothing
        Me.m_bPrimaryGroup4 = Nothing
        Me.m_bPrimaryGroup5 = Nothing
        Me.m_bPrimaryGroup6 = Nothing
        Me.m_sPrimaryGroupOther = ""
        Me.m_sNotableIndividuals = ""
        Me.m_sWhatQuestion = ""
        Me.m_sFollowUp = ""
        Me.m_bPartEvalAtt = Nothing
        Me.m_bFilerAtt = Nothing
        Me.m_bSignInSheetAtt = Nothing
        Me.m_bAnyHandouts = Nothing
        Me.m_iNumberofHandouts = Nothing
        Me.m_bSystemsAdvocacy = Nothing
        Me.m_bTraining = Nothing
        Me.m_bEducationalWksp = Nothing
        Me.m_bOutreach = Nothing
        Me.m_bAT = Nothing
        ' Marks the object new, so any later refill of Staff or Organizations returns an empty
        ' table until a row is loaded or added.
        Me.m_bIsNew = True
    End Sub

    ''' <summary>
    ''' Writes only the pending columns of an existing row, then rewrites the staff and organization
    ''' junction rows from the cached tables. With CheckForDifferences True, it first loads a second
    ''' copy of the row and throws UnderlyingDataHasChangedException if that copy's hash differs
    ''' from the baseline. Edits made elsewhere since the last Load, Add or Update therefore stop
    ''' the write. Errors are rethrown.
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update
        Dim result As Boolean = False
        Try
            If Me.HasChanges Then
                If CheckForDifferences Then
                    ' The copy shares the data client and replica flag but is a separate object,
                    ' so loading it leaves this object's fields and pending entries untouched.
                    Dim CheckObject As New cOutreach(m_oDataClient, m_bIsReplica)
                    CheckObject.Load(Me.HID)
                    ' A row deleted elsewhere normally fails this test too, since the copy's Load
                    ' finds nothing and its cleared text differs from the baseline.
                    If CheckObject.GetHashCode <> Me.m_OriginalHashCode Then
                        Throw New UnderlyingDataHasChangedException
                    End If
                End If

                ' This runs before GetEnumerator because setting rChange adds a Hashtable entry,
                ' and changing a Hashtable during enumeration makes the enumerator throw. If
                ' rChange is already True, the setter adds nothing and the column keeps its stored
                ' value.
                If m_bIsReplica AndAlso Not m_brNew Then
                    rChange = True
                End If

                ' Hashtable order is unspecified, so the SET items may come in any order. Each
                ' item stands alone, so the order does not affect the result.
                Dim IDE As IDictionaryEnumerator = m_UpdateHash.GetEnumerator
                Dim strSQL As String = "UPDATE [Outreach] SET "
                While IDE.MoveNext
                    ' Int32, Decimal and Boolean values take this branch, while strings are
                    ' excluded even when their text is numeric. For example, Hours 2.5 gives
                    ' "Hours = 2.5, " and a flag changed to True gives "ActType1 = True, ".
                    If IsNumeric(IDE.Value) AndAlso Not TypeOf IDE.Value Is String Then
                        If IDE.Key = "SystemsAdvocacy" Then
                            ' SystemsAdvocacy is the one key whose column name differs, so it is
                            ' renamed here. Its value is concatenated directly instead of through
                            ' the invariant conversion, which for a Boolean gives the same True or
                            ' False text.
                            strSQL &= "[Systems Advocacy] = " & IDE.Value & ", "
                        Else
                            strSQL &= IDE.Key & " = " & Convert.ToString(IDE.Value, System.Globalization.CultureInfo.InvariantCulture) & ", "
                        End If
                    ElseIf TypeOf IDE.Value Is DateTime Then
                        ' Either test matches DateTime.MinValue, which is how
                        ' OutreachDateTimeObject stores DBNull. Both date columns are then nulled
                        ' together.
                        If IDE.Value = Nothing OrElse IDE.Value = CType(Nothing, DateTime) Then
                            strSQL &= "OutreachDate = null, OutreachTime = null, "
                        Else
                            ' The key is not used in this branch; the fixed OutreachDate and
                            ' OutreachTime names are written instead. That holds only while
                            ' OutreachDateTime is the only DateTime-typed property. The date is
                            ' passed to FormatDate as MM/dd/yyyy text.
                            Dim datestring As String = CType(IDE.Value, DateTime).ToString("MM/dd/yyyy")
                            strSQL &= "OutreachDate= " & m_oDataClient.FormatDate(datestring) & ", "
                            ' Seconds are dropped here, but Load adds them back from
                            ' OutreachTime. For example, 14:05:30 is saved as "02:05 PM" and
                            ' reloads as 14:05:00, so the held time drops them as well below.
                            datestring = CType(IDE.Value, DateTime).ToString("hh:mm tt")
                            ' hh:mm tt is a 12-hour clock with AM or PM, so 00:30 becomes "12:30
                            ' AM" and 17:45 becomes "05:45 PM".
                            strSQL &= "OutreachTime= " & m_oDataClient.FormatDate(datestring) & ", "
                        End If
                    ElseIf IDE.Key = "Notes" AndAlso IDE.Value = "" OrElse TryCast(IDE.Value, String) = String.Empty Then
                        ' And binds tighter than OrElse, so the test reads as (key Notes and
                        ' empty) or empty text. VB treats Nothing and "" as equal, so text set to
                        ' either is written as null. For example, clearing FollowUp gives
                        ' "FollowUp = null, ".
                        strSQL &= IDE.Key & " = null, "
                    Else
                        ' Any other value is quoted through CDataClientBase.Quote; for example, an
                        ' OutreachName change produces "OutreachName = " followed by the quoted
                        ' text.
                        strSQL &= IDE.Key & " = " & CDataClientBase.Quote(IDE.Value) & ", "
                    End If
                End While
                ' Removes the comma and space left after the last item. The SET list is never
                ' empty here, because HasChanges guaranteed at least one entry.
                strSQL = strSQL.Remove(strSQL.Length - 2, 2)
                ' The row is chosen by m_iHID, the value set by Load or Add.
                strSQL &= " WHERE HID=" & m_iHID
                m_oDataClient.ExecuteNonQuery(strSQL)

                ' This must run before m_UpdateHash.Clear, because it reads whether the date was
                ' among the written columns. When the date was written, the held time loses its
                ' seconds to match the stored OutreachTime.
                Me.m_OriginalHashCode = StoredHashCode(m_UpdateHash.ContainsKey("OutreachDateTime"))
                m_UpdateHash.Clear()
                Me.m_bIsNew = False
            End If

            'UpdateStaffAndOrganizations
            UpdateStaff()
            ' Both junction rewrites run even when no field was pending, so Update alone saves
            ' edits to the Staff or Organizations tables. Each rewrite opens and commits its own
            ' transaction, separate from the UPDATE statement above.
            UpdateOrganizations()

            result = True
        Catch ex As Exception
            Throw ex
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Removes the Outreach row and its rows in both junction tables inside one transaction, then
    ''' commits if the client still reports the transaction open. Any error triggers a rollback
    ''' before it is rethrown. The fields stay in memory and IsNew becomes True, so a later Add
    ''' inserts them as a new row with a new HID.
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete
        Dim result As Boolean = False
        Try
            m_oDataClient.BeginTransaction()

            'Delete from Outreach
            Dim strSQL As String = "DELETE FROM [Outreach] WHERE HID = " & m_iHID
            ' The parent row is deleted first and the junction rows after it. All three statements
            ' share the transaction, so a failure in any one of them leads to RollBackTransaction
            ' for all of them.
            m_oDataClient.ExecuteNonQuery(strSQL)

            'Cascade delete from all child tables
            'Organization-Outreach Junction
            strSQL = "DELETE FROM [Organization-Outreach Junction] WHERE HID = " & HID.ToString
            m_oDataClient.ExecuteNonQuery(strSQL)

            'People-Outreach Junction
            strSQL = "DELETE FROM [People-Outreach Junction] WHERE HID = " & HID.ToString
            m_oDataClient.ExecuteNonQuery(strSQL)

            ' The commit happens only while the client reports the transaction as still open.
            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.CommitTransaction()
            End If

            ' HID is left as it was and only the new flag changes, so any refill of Staff or
            ' Organizations now returns an empty table.
            m_bIsNew = True

            result = True
        Catch ex As Exception
            ' The rollback happens only while the client reports an open transaction, and the
            ' original exception is then rethrown.
            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.RollBackTransaction()
            End If
            Throw ex
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Inserts every field as a new Outreach row, whatever m_UpdateHash holds, and reads back the
    ''' HID the database assigns. It then sets the hash baseline and writes the cached Staff and
    ''' Organizations tables under that HID. IsNew is not checked, so calling Add on a loaded object
    ''' inserts a second row.
    ''' </summary>
    Public Function Add() As Boolean Implements IDatabaseObject.Add
        Dim result As Boolean = False
        Dim strSQL As String
        Try
            If m_bIsReplica Then
                ' Goes through the setter, so rNew is also recorded as pending. That entry is
                ' discarded when m_UpdateHash is cleared after the insert, because the INSERT
                ' writes m_brNew directly.
                rNew = True
            End If

            'Insert record into Outreach
            strSQL = "INSERT INTO [Outreach] (rNew, rChange, ProjectID, UserID, CommunityServiceID, ATOutreachID, Hours, OutreachName, OutreachDate, OutreachTime, ActType1, ActType2, ActType3, ActType4, ActType5, ActType6, CommEd, ActTypeOtherDesc, RecurringActivity, NumberofAttendees, SubArea1, SubArea2, SubArea3, SubArea4, SubArea5, SubArea6, SubArea7, SubArea8, SubArea9, SubArea10, SubAreaOther, MaterialsDistributed, Dist1, Dist2, Dist3, DistOther, PrimaryGroup1, PrimaryGroup2, PrimaryGroup3, PrimaryGroup4, PrimaryGroup5, PrimaryGroup6, PrimaryGroupOther, NotableIndividuals, WhatQuestion, FollowUp, PartEvalAtt, FilerAtt, SignInSheetAtt, AnyHandouts, NumberofHandouts, [Systems Advocacy], Training, EducationalWksp, Outreach, [AT], "
            ' The column list is built with a trailing ", " that this Remove strips, the same way
            ' the values list is closed below.
            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            strSQL &= ") VALUES ("
            ' Flags follow one rule: IIf yields the flag itself when True, which concatenates as
            ' True, and the text 0 when False. IIf evaluates both branches before it chooses, so
            ' any call inside either branch always runs.
            strSQL &= IIf(m_brNew, m_brNew, "0") & ", "
            strSQL &= IIf(m_brChange, m_brChange, "0") & ", "
            ' A number equal to Nothing, that is 0, is written as Null. For example, ProjectID 0
            ' becomes Null, while ProjectID 12 becomes 12.
            strSQL &= IIf(m_iProjectID <> Nothing, m_iProjectID, "Null") & ", "
            strSQL &= IIf(m_iUserID <> Nothing, m_iUserID, "Null") & ", "
            strSQL &= IIf(m_iCommunityServiceID <> Nothing, m_iCommunityServiceID, "Null") & ", "
            strSQL &= IIf(m_iATOutreachID <> Nothing, m_iATOutreachID, "Null") & ", "
            ' Hours uses invariant formatting, so 7.25 is written as 7.25 in any culture, and 0
            ' becomes Null.
            strSQL &= IIf(m_dHours <> Nothing, m_dHours.ToString(System.Globalization.CultureInfo.InvariantCulture), "Null") & ", "
            ' A name of "" or Nothing becomes Null, because VB's string <> treats the two as
            ' equal, and any other text is quoted. Quote is called even when Null is chosen,
            ' because IIf evaluates both arguments.
            strSQL &= IIf(m_sOutreachName <> Nothing, CDataClientBase.Quote(m_sOutreachName), "Null") & ", "
            ' The single held DateTime is split into the two columns. DateTime.MinValue writes
            ' Null to both, matching the nulls that Update writes for the same value.
            If m_dOutreachDateTime <> Nothing Then
                Dim datestring As String = m_dOutreachDateTime.ToString("MM/dd/yyyy")
                strSQL &= m_oDataClient.FormatDate(datestring) & ", "
                ' Seconds are lost here, and StoredHashCode(True) below trims the held time to
                ' match. For example, 16:40:59 is inserted as "04:40 PM" and held afterwards as
                ' 16:40:00.
                datestring = m_dOutreachDateTime.ToString("hh:mm tt")
                strSQL &= m_oDataClient.FormatDate(datestring) & ", "
            Else
                strSQL &= " Null, Null, "
            End If
            strSQL &= IIf(m_bActType1, m_bActType1, "0") & ", "
            strSQL &= IIf(m_bActType2, m_bActType2, "0") & ", "
            strSQL &= IIf(m_bActType3, m_bActType3, "0") & ", "
            strSQL &= IIf(m_bActType4, m_bActType4, "0") & ", "
            strSQL &= IIf(m_bActType5, m_bActType5, "0") & ", "
            strSQL &= IIf(m_bActType6, m_bActType6, "0") & ", "
            strSQL &= IIf(m_bCommEd, m_bCommEd, "0") & ", "
            strSQL &= IIf(m_sActTypeOtherDesc <> Nothing, CDataClientBase.Quote(m_sActTypeOtherDesc), "Null") & ", "
            strSQL &= IIf(m_bRecurringActivity, m_bRecurringActivity, "0") & ", "
            strSQL &= IIf(m_iNumberofAttendees <> Nothing, m_iNumberofAttendees, "Null") & ", "
            strSQL &= IIf(m_bSubArea1, m_bSubArea1, "0") & ", "
            strSQL &= IIf(m_bSubArea2, m_bSubArea2, "0") & ", "
            strSQL &= IIf(m_bSubArea3, m_bSubArea3, "0") & ", "
            strSQL &= IIf(m_bSubArea4, m_bSubArea4, "0") & ", "
            strSQL &= IIf(m_bSubArea5, m_bSubArea5, "0") & ", "
            strSQL &= IIf(m_bSubArea6, m_bSubArea6, "0") & ", "
            strSQL &= IIf(m_bSubArea7, m_bSubArea7, "0") & ", "
            strSQL &= IIf(m_bSubArea8, m_bSubArea8, "0") & ", "
            strSQL &= IIf(m_bSubArea9, m_bSubArea9, "0") & ", "
            strSQL &= IIf(m_bSubArea10, m_bSubArea10, "0") & ", "
            strSQL &= IIf(m_sSubAreaOther <> Nothing, CDataClientBase.Quote(m_sSubAreaOther), "Null") & ", "
            strSQL &= IIf(m_bMaterialsDistributed, m_bMaterialsDistributed, "0") & ", "
            strSQL &= IIf(m_bDist1, m_bDist1, "0") & ", "
            strSQL &= IIf(m_bDist2, m_bDist2, "0") & ", "
            strSQL &= IIf(m_bDist3, m_bDist3, "0") & ", "
            strSQL &= IIf(m_sDistOther <> Nothing, CDataClientBase.Quote(m_sDistOther), "Null") & ", "
            strSQL &= IIf(m_bPrimaryGroup1, m_bPrimaryGroup1, "0") & ", "
            strSQL &= IIf(m_bPrimaryGroup2, m_bPrimaryGroup2, "0") & ", "
            strSQL &= IIf(m_bPrimaryGroup3, m_bPrimaryGroup3, "0") & ", "
            strSQL &= IIf(m_bPrimaryGroup4, m_bPrimaryGroup4, "0") & ", "
            strSQL &= IIf(m_bPrimaryGroup5, m_bPrimaryGroup5, "0") & ", "
            strSQL &= IIf(m_bPrimaryGroup6, m_bPrimaryGroup6, "0") & ", "
            strSQL &= IIf(m_sPrimaryGroupOther <> Nothing, CDataClientBase.Quote(m_sPrimaryGroupOther), "Null") & ", "
            strSQL &= IIf(m_sNotableIndividuals <> Nothing, CDataClientBase.Quote(m_sNotableIndividuals), "Null") & ", "
            strSQL &= IIf(m_sWhatQuestion <> Nothing, CDataClientBase.Quote(m_sWhatQuestion), "Null") & ", "
            strSQL &= IIf(m_sFollowUp <> Nothing, CDataClientBase.Quote(m_sFollowUp), "Null") & ", "
            strSQL &= IIf(m_bPartEvalAtt, m_bPartEvalAtt, "0") & ", "
            strSQL &= IIf(m_bFilerAtt, m_bFilerAtt, "0") & ", "
            strSQL &= IIf(m_bSignInSheetAtt, m_bSignInSheetAtt, "0") & ", "
            strSQL &= IIf(m_bAnyHandouts, m_bAnyHandouts, "0") & ", "
            strSQL &= IIf(m_iNumberofHandouts <> Nothing, m_iNumberofHandouts, "Null") & ", "
            ' The SystemsAdvocacy value goes into the spaced [Systems Advocacy] column, matching
            ' its position in the column list.
            strSQL &= IIf(m_bSystemsAdvocacy, m_bSystemsAdvocacy, "0") & ", "
            strSQL &= IIf(m_bTraining, m_bTraining, "0") & ", "
            strSQL &= IIf(m_bEducationalWksp, m_bEducationalWksp, "0") & ", "
            strSQL &= IIf(m_bOutreach, m_bOutreach, "0") & ", "
            strSQL &= IIf(m_bAT, m_bAT, "0") & ", "
            strSQL &= ""
            ' Strips the last ", " before closing the list. The column list and the values list
            ' each hold 56 entries in the same order, so a field added to one must be added to the
            ' other at the same position.
            strSQL = strSQL.Remove(strSQL.Length - 2, 2)
            strSQL &= ")"
            ' HID is assigned by the database. It is read back with the insert.
            m_iHID = m_oDataClient.ExecuteInsert(strSQL)

            ' This must be set before UpdateStaff and UpdateOrganizations run, because the refresh
            ' in GetStaff and GetOrganizations filters by HID only when IsNew is False. Otherwise
            ' the refreshed tables would come back empty.
            m_bIsNew = False

            ' The INSERT wrote every field, so nothing is pending. The current state, with
            ' the seconds dropped as stored, becomes the baseline for the concurrency check in Update.
            m_UpdateHash.Clear()
            ' True is passed even when there is no date, because trimming DateTime.MinValue
            ' changes nothing.
            Me.m_OriginalHashCode = StoredHashCode(True)
            'Change was successful, now update staff and organizations.
            UpdateStaff()
            UpdateOrganizations()

            result = True
        Catch ex As Exception
            Throw ex
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Replaces this HID's People-Outreach Junction rows, inside one transaction, with the distinct
    ''' non-null UserID values in the cached Staff table, then reloads the cache. It does nothing
    ''' before the record has a positive HID or when Staff was never read, so junction rows the
    ''' caller never fetched are left alone.
    ''' </summary>
    Private Sub UpdateStaff()
        If HID <= 0 Then
            Return
        End If
        If m_dsStaff Is Nothing OrElse m_dsStaff.Tables.Count = 0 Then
            Return
        End If

        Try
            'Work with only distinct rows from the dataset.
            Dim dtNewInfo As DataTable = CDataClientBase.SelectDTDistinct(m_dsStaff.Tables(0), New String() {"UserID"})

            ' The transaction is opened only after the distinct table is built, so a failure in
            ' that step leaves no transaction to roll back.
            m_oDataClient.BeginTransaction()
            'removing the records that exist in the database to get a fresh start.
            m_oDataClient.ExecuteNonQuery("DELETE FROM [People-Outreach Junction] WHERE HID = " & HID)

            Dim iNumOfRecords As Integer = 0
            If dtNewInfo.Rows.Count > 0 Then
                For Each DRNew As DataRow In dtNewInfo.Rows
                    ' Rows without a UserID are skipped rather than inserted.
                    If Not IsDBNull(DRNew.Item("UserID")) Then
                        'recording all records that should exist in the database.
                        Dim strSQL As String = "INSERT INTO [People-Outreach Junction] (UserID, HID) VALUES (" & DRNew.Item("UserID") & ", " & HID & ")"
                        iNumOfRecords += m_oDataClient.ExecuteNonQuery(strSQL)
                    End If
                Next
            End If

            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.CommitTransaction()
            End If
            'Update cached staff dataset
            GetStaff()
        Catch ex As Exception
            ' On failure, the delete and any inserts are rolled back together, so the junction
            ' rows stay as they were, and the cache is not refreshed before the exception is
            ' rethrown.
            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.RollBackTransaction()
            End If
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same replace-all scheme as UpdateStaff, applied to the Organization-Outreach Junction with
    ''' the OrganizationID values from the cached Organizations table.
    ''' </summary>
    Private Sub UpdateOrganizations()
        If HID <= 0 Then
            Return
        End If
        If m_dsOrganizations Is Nothing OrElse m_dsOrganizations.Tables.Count = 0 Then
            Return
        End If

        Try
            'Work with only distinct rows from the dataset.
            Dim dtNewInfo As DataTable = CDataClientBase.SelectDTDistinct(m_dsOrganizations.Tables(0), New String() {"OrganizationID"})

            m_oDataClient.BeginTransaction()
            'removing the records that exist in the database to get a fresh start.
            m_oDataClient.ExecuteNonQuery("DELETE FROM [Organization-Outreach Junction] WHERE HID = " & HID)

            Dim iNumOfRecords As Integer = 0
            If dtNewInfo.Rows.Count > 0 Then
                For Each DRNew As DataRow In dtNewInfo.Rows
                    ' Rows without an OrganizationID are skipped rather than inserted.
                    If Not IsDBNull(DRNew.Item("OrganizationID")) Then
                        'recording all records that should exist in the database.
                        Dim strSQL As String = "INSERT INTO [Organization-Outreach Junction] (OrganizationID, HID) VALUES (" & DRNew.Item("OrganizationID") & ", " & HID & ")"
                        iNumOfRecords += m_oDataClient.ExecuteNonQuery(strSQL)
                    End If
                Next
            End If

            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.CommitTransaction()
            End If
            'Update cached organizations dataset
            GetOrganizations()
        Catch ex As Exception
            ' As in UpdateStaff, the delete and the inserts are rolled back together and the cache
            ' is left as it was.
            If m_oDataClient.TransactionIsOpen Then
                m_oDataClient.RollBackTransaction()
            End If
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the Staff cache from the database and raises StaffChanged. The old DataSet is
    ''' disposed first, so tables handed out earlier are no longer the cache. The inner join with
    ''' [Database Users] drops junction rows whose UserID has no user row, and because UpdateStaff
    ''' rewrites the junction from this table, such rows disappear on the next save.
    ''' </summary>
    Private Sub GetStaff()
        If m_dsStaff IsNot Nothing Then
            m_dsStaff.Dispose()
        End If
        m_dsStaff = Nothing
        ' Without a data client, the cache stays Nothing and no event fires.
        If m_oDataClient Is Nothing Then
            Return
        End If

        Dim bsSQL As New CBuildSQL
        bsSQL.SQL = "Select [People-Outreach Junction].UserID from [People-Outreach Junction] INNER JOIN [Database Users] ON ([People-Outreach Junction].UserID = [Database Users].UserID)"
        ' A new record has no HID yet, so the always-false 0=1 condition returns an empty table
        ' that still has the UserID column for callers to add rows to.
        If Me.IsNew Then
            'Force empty dataset for "new" records.
            bsSQL.AddItem("0=1")
        Else
            bsSQL.AddItem("[People-Outreach Junction].HID = " & HID)
        End If

        m_dsStaff = New DataSet
        ' Fill adds the query result as the single table that is read as Tables(0) below.
        m_oDataClient.DataAdapter(bsSQL.SQL).Fill(m_dsStaff)
        ' The table is named after HID, so a new record's table is called Staff0 until the record
        ' is saved and the cache refreshed.
        m_dsStaff.Tables(0).TableName = "Staff" & HID.ToString
        RaiseEvent StaffChanged(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' Same as GetStaff, but for organizations. The join with [Organizations] leaves out junction
    ''' rows whose OrganizationID has no organization row, and the result, named Organizations plus
    ''' the HID, replaces the cache before OrganizationsChanged fires.
    ''' </summary>
    Private Sub GetOrganizations()
        If m_dsOrganizations IsNot Nothing Then
            m_dsOrganizations.Dispose()
        End If
        m_dsOrganizations = Nothing
        ' Without a data client, Organizations returns Nothing and no event fires.
        If m_oDataClient Is Nothing Then
            Return
        End If

        Dim bsSQL As New CBuildSQL
        bsSQL.SQL = "Select [Organization-Outreach Junction].OrganizationID from [Organization-Outreach Junction] INNER JOIN [Organizations] ON ([Organization-Outreach Junction].OrganizationID = [Organizations].OrganizationID)"
        ' For a new record, the always-false condition gives an empty table with an OrganizationID
        ' column, ready for rows that Add will write once the HID exists.
        If Me.IsNew Then
            'Force empty dataset for "new" records.
            bsSQL.AddItem("0=1")
        Else
            bsSQL.AddItem("[Organization-Outreach Junction].HID = " & HID)
        End If

        m_dsOrganizations = New DataSet
        m_oDataClient.DataAdapter(bsSQL.SQL).Fill(m_dsOrganizations)
        m_dsOrganizations.Tables(0).TableName = "Organizations" & HID.ToString
        RaiseEvent OrganizationsChanged(Me, New EventArgs)
    End Sub

End Class
