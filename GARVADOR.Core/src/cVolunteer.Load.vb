' Fills a cVolunteer from one row of the Volunteer table, found either by its HID key or by the
' PersonID it belongs to. LoadByPersonID looks up the HID with a scalar query and hands it to
' Load. Load resets the object with Clear, reads the row with SELECT *, and copies each non-NULL
' column into its property; only the key is written straight into m_iHID. After every column is
' copied, the update table is emptied, a hash of ToString() is kept as the loaded baseline, and
' the object stops counting as new. Both load methods query through the data client given to the
' constructor, so it must be set first.
Imports fenvibex.DataTools


Partial Public Class cVolunteer
    Implements IDatabaseObject

#Region "Class Implementation"

    ' these are the members from the database table
    ''' <summary>
    ''' The detail texts start empty rather than Nothing, and a NULL column in Load leaves them as
    ''' they are.
    ''' </summary>
    Private m_sf1specify As String = ""
    Private m_sf2specify As String = ""
    Private m_sf3specify As String = ""
    Private m_sf4specify As String = ""
    Private m_sf5specify As String = ""
    Private m_sf6specify As String = ""


    ' internal variables for tracking class state
    ''' <summary>
    ''' Stays 0 until a row has been loaded. After that it holds the hash of ToString() taken as the
    ''' load finished.
    ''' </summary>
    Private m_OriginalHashCode As Integer = 0
    ''' <summary>
    ''' Set once from the constructor argument; the load path neither reads nor changes it.
    ''' </summary>
    Private m_bIsReplica As Boolean = False


    ''' <summary>
    ''' Builds an empty object that has not been loaded yet and is tied to one data client, which
    ''' every later query uses. Both parameters are ByRef but are only read, so the caller's
    ''' variables are never changed here.
    ''' </summary>
    Public Sub New(ByRef _oDataClient As CDataClientBase, ByRef _bIsReplica As Boolean)
        ' initialize this object's private members
        m_oDataClient = _oDataClient
        ' A fresh table per instance, so objects sharing one data client never share pending
        ' updates.
        m_UpdateHash = New Hashtable()
        m_bIsReplica = _bIsReplica
        ' Starts as new; only a successful Load turns this off, so an object whose load found no
        ' row still counts as new.
        m_bIsNew = True

    End Sub


#End Region

#Region "Shared Methods"


    ''' <summary>
    ''' Returns False without loading when the HID lookup comes back as DBNull. Otherwise it returns
    ''' whatever Load returns for that HID, including Load's exceptions.
    ''' </summary>
    Public Function LoadByPersonID(ByVal _PersonID As Integer) As Boolean
        Dim sSQL As String
        Dim id As Object
        ' _PersonID is an Integer, so the text added to the query can only be a number; for
        ' example, 7 gives "SELECT HID FROM [Volunteer] WHERE PersonID = 7".
        sSQL = "SELECT HID FROM [Volunteer] WHERE PersonID = " & _PersonID
        id = m_oDataClient.ExecuteScalar(sSQL)
        ' A found HID, for example 42, is converted with CInt and passed on as Load(42). If
        ' several rows share the PersonID, which HID comes back depends on the data client's
        ' scalar call.
        If Not IsDBNull(id) Then
            Return Load(CInt(id))
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True only when a row with this HID was read. It returns False when none matches, and
    ''' any error from the query or a conversion is thrown again to the caller. The reader is closed
    ''' in every case.
    ''' </summary>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load

        Dim sSQL As String
        Dim oDataReader As IDataReader = Nothing
        Dim bLoaded As Boolean = False

        Try


            ' Runs before the query, so whatever Clear resets is already reset even when no row
            ' matches and False is returned.
            Clear()

            ' For example, _HID = 42 builds "SELECT * FROM [Volunteer] WHERE HID= 42". Columns are
            ' then fetched by name, so the table must contain every column read below, or the
            ' lookup fails and the error reaches the caller.
            sSQL = "SELECT * FROM [Volunteer] WHERE HID= " & _HID

            oDataReader = m_oDataClient.ExecuteReader(sSQL)

            ' Read is called once, so only the first returned row is used; with no row, every step
            ' in this block is skipped.
            If oDataReader.Read() Then

                ' Every column follows the same rule: a NULL value skips the assignment, so the
                ' property keeps the value it had after Clear. Non-NULL values go through the
                ' properties rather than the fields.
                If Not IsDBNull(oDataReader("PersonID")) Then
                    PersonID = CType(oDataReader("PersonID"), Integer)
                End If

                If Not IsDBNull(oDataReader("QuestionA1")) Then
                    QuestionA1 = CType(oDataReader("QuestionA1"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA2")) Then
                    QuestionA2 = CType(oDataReader("QuestionA2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA3")) Then
                    QuestionA3 = CType(oDataReader("QuestionA3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA4")) Then
                    QuestionA4 = CType(oDataReader("QuestionA4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA5")) Then
                    QuestionA5 = CType(oDataReader("QuestionA5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA6")) Then
                    QuestionA6 = CType(oDataReader("QuestionA6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA7")) Then
                    QuestionA7 = CType(oDataReader("QuestionA7"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA8")) Then
                    QuestionA8 = CType(oDataReader("QuestionA8"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA9")) Then
                    QuestionA9 = CType(oDataReader("QuestionA9"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionA10")) Then
                    QuestionA10 = CType(oDataReader("QuestionA10"), Boolean)
                End If

                If Not IsDBNull(oDataReader("QuestionB1")) Then
                    QuestionB1 = CType(oDataReader("QuestionB1"), Boolean)
                End If

                ' The column names differ in letter case between columns; each lookup uses the
                ' exact text given here, and the property name written alongside it matches that
                ' same text.
                If Not IsDBNull(oDataReader("questionB2")) Then
                    questionB2 = CType(oDataReader("questionB2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("Questionb3")) Then
                    Questionb3 = CType(oDataReader("Questionb3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb4")) Then
                    questionb4 = CType(oDataReader("questionb4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb5")) Then
                    questionb5 = CType(oDataReader("questionb5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb6")) Then
                    questionb6 = CType(oDataReader("questionb6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb7")) Then
                    questionb7 = CType(oDataReader("questionb7"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb8")) Then
                    questionb8 = CType(oDataReader("questionb8"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb9")) Then
                    questionb9 = CType(oDataReader("questionb9"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb10")) Then
                    questionb10 = CType(oDataReader("questionb10"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionb11")) Then
                    questionb11 = CType(oDataReader("questionb11"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc1")) Then
                    questionc1 = CType(oDataReader("questionc1"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc2")) Then
                    questionc2 = CType(oDataReader("questionc2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc3")) Then
                    questionc3 = CType(oDataReader("questionc3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc4")) Then
                    questionc4 = CType(oDataReader("questionc4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc5")) Then
                    questionc5 = CType(oDataReader("questionc5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionc6")) Then
                    questionc6 = CType(oDataReader("questionc6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond1")) Then
                    questiond1 = CType(oDataReader("questiond1"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond2")) Then
                    questiond2 = CType(oDataReader("questiond2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond3")) Then
                    questiond3 = CType(oDataReader("questiond3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond4")) Then
                    questiond4 = CType(oDataReader("questiond4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond5")) Then
                    questiond5 = CType(oDataReader("questiond5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiond6")) Then
                    questiond6 = CType(oDataReader("questiond6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione1")) Then
                    questione1 = CType(oDataReader("questione1"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione2")) Then
                    questione2 = CType(oDataReader("questione2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione3")) Then
                    questione3 = CType(oDataReader("questione3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione4")) Then
                    questione4 = CType(oDataReader("questione4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione6")) Then
                    questione6 = CType(oDataReader("questione6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione7")) Then
                    questione7 = CType(oDataReader("questione7"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione8")) Then
                    questione8 = CType(oDataReader("questione8"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione9")) Then
                    questione9 = CType(oDataReader("questione9"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione10")) Then
                    questione10 = CType(oDataReader("questione10"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione11")) Then
                    questione11 = CType(oDataReader("questione11"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione12")) Then
                    questione12 = CType(oDataReader("questione12"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione13")) Then
                    questione13 = CType(oDataReader("questione13"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione14")) Then
                    questione14 = CType(oDataReader("questione14"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questione15")) Then
                    questione15 = CType(oDataReader("questione15"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questionf1")) Then
                    questionf1 = CType(oDataReader("questionf1"), Boolean)
                End If

                ' Text answers are cast with CType to String. Because a NULL column is skipped,
                ' the detail text stays at its empty-string start instead of becoming Nothing.
                If Not IsDBNull(oDataReader("f1specify")) Then
                    f1specify = CType(oDataReader("f1specify"), String)
                End If

                If Not IsDBNull(oDataReader("questionf2")) Then
                    questionf2 = CType(oDataReader("questionf2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("f2specify")) Then
                    f2specify = CType(oDataReader("f2specify"), String)
                End If

                If Not IsDBNull(oDataReader("questionf3")) Then
                    questionf3 = CType(oDataReader("questionf3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("f3specify")) Then
                    f3specify = CType(oDataReader("f3specify"), String)
                End If

                If Not IsDBNull(oDataReader("questionf4")) Then
                    questionf4 = CType(oDataReader("questionf4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("f4specify")) Then
                    f4specify = CType(oDataReader("f4specify"), String)
                End If

                If Not IsDBNull(oDataReader("questionf5")) Then
                    questionf5 = CType(oDataReader("questionf5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("f5specify")) Then
                    f5specify = CType(oDataReader("f5specify"), String)
                End If

                If Not IsDBNull(oDataReader("questionf6")) Then
                    questionf6 = CType(oDataReader("questionf6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("f6specify")) Then
                    f6specify = CType(oDataReader("f6specify"), String)
                End If

                If Not IsDBNull(oDataReader("questiong1")) Then
                    questiong1 = CType(oDataReader("questiong1"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong2")) Then
                    questiong2 = CType(oDataReader("questiong2"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong3")) Then
                    questiong3 = CType(oDataReader("questiong3"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong4")) Then
                    questiong4 = CType(oDataReader("questiong4"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong5")) Then
                    questiong5 = CType(oDataReader("questiong5"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong6")) Then
                    questiong6 = CType(oDataReader("questiong6"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong7")) Then
                    questiong7 = CType(oDataReader("questiong7"), Boolean)
                End If

                If Not IsDBNull(oDataReader("questiong8")) Then
                    questiong8 = CType(oDataReader("questiong8"), Boolean)
                End If

                ' The key is written into m_iHID directly instead of through a property, so it is
                ' the only column loaded without going through a setter. It is read after the
                ' answers, but that order makes no difference, since nothing before the
                ' update-table reset depends on it.
                If Not IsDBNull(oDataReader("HID")) Then
                    m_iHID = CType(oDataReader("HID"), Integer)
                End If

                If Not IsDBNull(oDataReader("rNew")) Then
                    rNew = CType(oDataReader("rNew"), Boolean)
                End If

                If Not IsDBNull(oDataReader("rchange")) Then
                    rchange = CType(oDataReader("rchange"), Boolean)
                End If


                ' Emptied only after every property has been set, so the freshly loaded row starts
                ' with an empty update table no matter what the assignments above added to it.
                ' Moving this line above the assignments would leave their effects in the table.
                m_UpdateHash.Clear()
                ' Must come after every assignment so the baseline hash covers the whole loaded
                ' state. A hash of 0 means the object has never been loaded, but a loaded row
                ' whose ToString() hashes to 0 would look the same.
                m_OriginalHashCode = ToString().GetHashCode()

                ' Cleared only inside the row branch, matching the constructor's True, so
                ' new/loaded status follows whether a row was actually found.
                m_bIsNew = False

                bLoaded = True
            End If


        Catch ex As Exception
            Throw ex
        Finally
            ' Runs after success, after a missing row and after a thrown error alike. The null
            ' check covers a failure in ExecuteReader before any reader existed, and IsClosed
            ' avoids closing twice.
            If Not oDataReader Is Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
            End If
            oDataReader = Nothing
        End Try

        ' Still False unless the row branch finished, since bLoaded is set only as its last step.
        Return bLoaded

    End Function

#End Region

End Class
