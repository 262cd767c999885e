Imports System.Text
Imports fenvibex.DataTools

''' <summary>
''' GARVADOR.Core::cInsuranceHistory Class.
''' </summary>
Public Class cInsuranceHistory
    Implements IDatabaseObject


    ' Local variables for Properties

    Private m_OriginalHashCode As Integer = 0

    ''' <summary>
    ''' HID is the primary key. It is only set by Load and Add, never through a property.
    ''' </summary>
    Private m_iHID As Integer = 0
    Private m_iPersonID As Integer = 0
    Private m_iInsuranceID As Integer = 0
    Private m_sProvider As String = ""
    Private m_sProviderPhone As String = ""
    Private m_sDoctor As String = ""
    Private m_sDoctorPhone As String = ""
    ''' <summary>
    ''' Nothing for a Date is Date.MinValue, which Add and Update store as NULL.
    ''' </summary>
    Private m_dDate As Date = Nothing
    Private m_sNotes As String = ""
    Private m_iUserID As Integer = 0
    Private m_iSiteID As Integer = 0
    Private m_sPolicyNumber As String = ""
    Private m_iGrantID As Integer = 0
    Private m_brNew As Boolean = False
    Private m_brChange As Boolean = False

    ' The master replica flag
    Private m_bIsReplica As Boolean = False

#Region "Properties generated from fields"

    ''' <summary>
    ''' Property for Field: HID
    ''' </summary>
    ''' <returns>Returns the value</returns>
    Public ReadOnly Property HID() As Integer
        Get
            HID = m_iHID
        End Get

    End Property

    ''' <summary>
    ''' Property for Field: PersonID
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property PersonID() As Integer
        Get
            PersonID = m_iPersonID
        End Get

        Set(value As Integer)
            ' An equal value exits here without recording a change or raising the event. For
            ' strings, VB treats Nothing and "" as equal.
            If (m_iPersonID = value) Then
                Exit Property
            End If

            m_iPersonID = value

            ' The key is the column name used in Update. One entry per column holds only the
            ' latest value.
            If m_UpdateHash.ContainsKey("PersonID") Then
                m_UpdateHash("PersonID") = m_iPersonID
            Else
                m_UpdateHash.Add("PersonID", m_iPersonID)
            End If


            RaiseEvent PersonIDChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: InsuranceID
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property InsuranceID() As Integer
        Get
            InsuranceID = m_iInsuranceID
        End Get

        Set(value As Integer)
            If (m_iInsuranceID = value) Then
                Exit Property
            End If

            m_iInsuranceID = value

            If m_UpdateHash.ContainsKey("InsuranceID") Then
                m_UpdateHash("InsuranceID") = m_iInsuranceID
            Else
                m_UpdateHash.Add("InsuranceID", m_iInsuranceID)
            End If


            RaiseEvent InsuranceIDChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: Provider
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property Provider() As String
        Get
            Provider = m_sProvider
        End Get

        Set(value As String)
            If (m_sProvider = value) Then
                Exit Property
            End If

            m_sProvider = value

            If m_UpdateHash.ContainsKey("Provider") Then
                m_UpdateHash("Provider") = m_sProvider
            Else
                m_UpdateHash.Add("Provider", m_sProvider)
            End If


            RaiseEvent ProviderChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: ProviderPhone
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property ProviderPhone() As String
        Get
            ProviderPhone = m_sProviderPhone
        End Get

        Set(value As String)
            If (m_sProviderPhone = value) Then
                Exit Property
            End If

            m_sProviderPhone = value

            If m_UpdateHash.ContainsKey("ProviderPhone") Then
                m_UpdateHash("ProviderPhone") = m_sProviderPhone
            Else
                m_UpdateHash.Add("ProviderPhone", m_sProviderPhone)
            End If


            RaiseEvent ProviderPhoneChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: Doctor
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property Doctor() As String
        Get
            Doctor = m_sDoctor
        End Get

        Set(value As String)
            If (m_sDoctor = value) Then
                Exit Property
            End If

            m_sDoctor = value

            If m_UpdateHash.ContainsKey("Doctor") Then
                m_UpdateHash("Doctor") = m_sDoctor
            Else
                m_UpdateHash.Add("Doctor", m_sDoctor)
            End If


            RaiseEvent DoctorChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: DoctorPhone
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property DoctorPhone() As String
        Get
            DoctorPhone = m_sDoctorPhone
        End Get

        Set(value As String)
            If (m_sDoctorPhone = value) Then
                Exit Property
            End If

            m_sDoctorPhone = value

            If m_UpdateHash.ContainsKey("DoctorPhone") Then
                m_UpdateHash("DoctorPhone") = m_sDoctorPhone
            Else
                m_UpdateHash.Add("DoctorPhone", m_sDoctorPhone)
            End If


            RaiseEvent DoctorPhoneChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: Date
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property [Date]() As Date
        Get
            [Date] = m_dDate
        End Get

        Set(value As Date)
            If (m_dDate = value) Then
                Exit Property
            End If

            m_dDate = value

            ' The key is the column name exactly as it is written into the UPDATE statement,
            ' so it keeps its square brackets here, while the Load code reads the column as
            ' "Date".
            If m_UpdateHash.ContainsKey("[Date]") Then
                m_UpdateHash("[Date]") = m_dDate
            Else
                m_UpdateHash.Add("[Date]", m_dDate)
            End If


            RaiseEvent DateChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: Notes
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property Notes() As String
        Get
            Notes = m_sNotes
        End Get

        Set(value As String)
            If (m_sNotes = value) Then
                Exit Property
            End If

            m_sNotes = value

            If m_UpdateHash.ContainsKey("Notes") Then
                m_UpdateHash("Notes") = m_sNotes
            Else
                m_UpdateHash.Add("Notes", m_sNotes)
            End If


            RaiseEvent NotesChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: UserID
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property UserID() As Integer
        Get
            UserID = m_iUserID
        End Get

        Set(value As Integer)
            If (m_iUserID = value) Then
                Exit Property
            End If

            m_iUserID = value

            If m_UpdateHash.ContainsKey("UserID") Then
                m_UpdateHash("UserID") = m_iUserID
            Else
                m_UpdateHash.Add("UserID", m_iUserID)
            End If


            RaiseEvent UserIDChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: SiteID
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property SiteID() As Integer
        Get
            SiteID = m_iSiteID
        End Get

        Set(value As Integer)
            If (m_iSiteID = value) Then
                Exit Property
            End If

            m_iSiteID = value

            If m_UpdateHash.ContainsKey("SiteID") Then
                m_UpdateHash("SiteID") = m_iSiteID
            Else
                m_UpdateHash.Add("SiteID", m_iSiteID)
            End If


            RaiseEvent SiteIDChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: PolicyNumber
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property PolicyNumber() As String
        Get
            PolicyNumber = m_sPolicyNumber
        End Get

        Set(value As String)
            If (m_sPolicyNumber = value) Then
                Exit Property
            End If

            m_sPolicyNumber = value

            If m_UpdateHash.ContainsKey("PolicyNumber") Then
                m_UpdateHash("PolicyNumber") = m_sPolicyNumber
            Else
                m_UpdateHash.Add("PolicyNumber", m_sPolicyNumber)
            End If


            RaiseEvent PolicyNumberChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: GrantID
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property GrantID() As Integer
        Get
            GrantID = m_iGrantID
        End Get

        Set(value As Integer)
            If (m_iGrantID = value) Then
                Exit Property
            End If

            m_iGrantID = value

            If m_UpdateHash.ContainsKey("GrantID") Then
                m_UpdateHash("GrantID") = m_iGrantID
            Else
                m_UpdateHash.Add("GrantID", m_iGrantID)
            End If


            RaiseEvent GrantIDChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: rNew
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property rNew() As Boolean
        Get
            rNew = m_brNew
        End Get

        Set(value As Boolean)
            If (m_brNew = value) Then
                Exit Property
            End If

            m_brNew = value

            If m_UpdateHash.ContainsKey("rNew") Then
                m_UpdateHash("rNew") = m_brNew
            Else
                m_UpdateHash.Add("rNew", m_brNew)
            End If


            RaiseEvent rNewChanged(Me, New System.EventArgs)
        End Set

    End Property

    ''' <summary>
    ''' Property for Field: rChange
    ''' </summary>
    ''' <returns>Returns / Sets the value</returns>
    Public Property rChange() As Boolean
        Get
            rChange = m_brChange
        End Get

        Set(value As Boolean)
            If (m_brChange = value) Then
                Exit Property
            End If

            m_brChange = value

            If m_UpdateHash.ContainsKey("rChange") Then
                m_UpdateHash("rChange") = m_brChange
            Else
                m_UpdateHash.Add("rChange", m_brChange)
            End If


            RaiseEvent rChangeChanged(Me, New System.EventArgs)
        End Set

    End Property

#End Region



    Private m_oDataClient As CDataClientBase

    ' Hash table for updates
    Private m_UpdateHash As Hashtable

    ' Is this object 'new' ?
    Private m_bIsNew As Boolean


    ''' <summary>
    ''' Unique Identifier for this object 
    ''' </summary>
    ''' <returns>Returns the Unique ID for this type of object</returns>
    Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            UniqueIdentifier = Me.HID
        End Get
    End Property


    ''' <summary>
    ''' Reloads the data from the database for this instance.
    ''' </summary>
    Public Sub ReLoad() Implements IDatabaseObject.ReLoad

        ' An ID of 0 means the object was never loaded or added, or it was cleared.
        If (Me.UniqueIdentifier = 0) Then
            ' If the current ID is 0, then simply exit.  This object
            ' hasn't been loaded from the database.
            Exit Sub
        End If

        ' The ID is captured first because Clear sets m_iHID back to 0.
        Dim CurrentUniqueIdentifier As Integer = Me.UniqueIdentifier
        Me.Clear()
        Me.Load(CurrentUniqueIdentifier)

    End Sub


    ''' <summary>
    '''  Hash code computed from the object's current values.
    ''' </summary>
    ''' <returns>Returns the hash code of the text listing of the object.</returns>
    Public Shadows Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' This is Shadows, not Overrides, so only calls made through a cInsuranceHistory
        ' reference use it. Two instances with the same field text give the same hash, which
        ' is what the Update check relies on.
        Return Me.ToString.GetHashCode()
    End Function


    ''' <summary>
    '''  Overridden ToString() function to list the contents as text.
    ''' </summary>
    ''' <returns>Returns a string listing each field and its value.</returns>
    Public Overrides Function ToString() As String Implements IDatabaseObject.ToString

        Dim oStringBuilder As StringBuilder

        ' Every field listed here feeds GetHashCode and so the change check in Update. A field
        ' left out of this text cannot be detected as changed underneath.
        oStringBuilder = New StringBuilder("GARVADOR.Core" & "::" & "cInsuranceHistory" & Environment.NewLine)

        oStringBuilder.Append("HID: " & Me.HID & Environment.NewLine)
        oStringBuilder.Append("PersonID: " & Me.PersonID & Environment.NewLine)
        oStringBuilder.Append("InsuranceID: " & Me.InsuranceID & Environment.NewLine)
        oStringBuilder.Append("Provider: " & Me.Provider & Environment.NewLine)
        oStringBuilder.Append("ProviderPhone: " & Me.ProviderPhone & Environment.NewLine)
        oStringBuilder.Append("Doctor: " & Me.Doctor & Environment.NewLine)
        oStringBuilder.Append("DoctorPhone: " & Me.DoctorPhone & Environment.NewLine)
        oStringBuilder.Append("Date: " & Me.[Date] & Environment.NewLine)
        oStringBuilder.Append("Notes: " & Me.Notes & Environment.NewLine)
        oStringBuilder.Append("UserID: " & Me.UserID & Environment.NewLine)
        oStringBuilder.Append("SiteID: " & Me.SiteID & Environment.NewLine)
        oStringBuilder.Append("PolicyNumber: " & Me.PolicyNumber & Environment.NewLine)
        oStringBuilder.Append("GrantID: " & Me.GrantID & Environment.NewLine)
        oStringBuilder.Append("rNew: " & Me.rNew & Environment.NewLine)
        oStringBuilder.Append("rChange: " & Me.rChange & Environment.NewLine)

        Return oStringBuilder.ToString

    End Function



    ''' <summary>
    '''  Sets the values for this object back to that of a brand 'new' instance.
    ''' </summary>
    Public Sub Clear() Implements IDatabaseObject.Clear

        ' Fields are reset below through the m_ variables, so no Changed event is raised and
        ' nothing enters the update hash.
        If m_UpdateHash.Count > 0 Then
            m_UpdateHash.Clear()
        End If

        m_OriginalHashCode = 0

        Me.m_iHID = 0
        Me.m_iPersonID = 0
        Me.m_iInsuranceID = 0
        Me.m_sProvider = ""
        Me.m_sProviderPhone = ""
        Me.m_sDoctor = ""
        Me.m_sDoctorPhone = ""
        Me.m_dDate = Nothing
        Me.m_sNotes = ""
        Me.m_iUserID = 0
        Me.m_iSiteID = 0
        Me.m_sPolicyNumber = ""
        Me.m_iGrantID = 0
        Me.m_brNew = False
        Me.m_brChange = False

        ' After Clear the object counts as new until Load or Add succeeds.
        m_bIsNew = True

    End Sub

    ''' <summary>
    '''  Save the current object's values to the database
    ''' </summary>
    Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements IDatabaseObject.Update

        Dim bReturn As Boolean = False

        ' Only perform update if there were fields that were
        ' actually updated for this instance.
        If HasChanges = False Then
            Return bReturn
        End If

        If CheckForDifferences Then
            ' Is the data still the same as what we originally loaded ?
            Dim clsObjectCheck As cInsuranceHistory
            clsObjectCheck = New cInsuranceHistory(m_oDataClient, m_bIsReplica)
            ' The check reloads the row by HID into a separate instance. Its text-based hash
            ' must equal the one taken at the last Load, Add or Update, otherwise nothing is
            ' written and the exception is thrown.
            clsObjectCheck.Load(Me.HID)

            If Not clsObjectCheck.GetHashCode = m_OriginalHashCode Then
                Throw New UnderlyingDataHasChangedException
            End If
        End If

        ' Prepare the update statement
        Try

            ' This goes through the property, so rChange enters the update hash and is written
            ' by this same statement. It must happen before the enumerator below is created,
            ' because adding to a Hashtable while enumerating it throws.
            If m_bIsReplica AndAlso Not m_brNew Then
                ' Set rChange flag to true if we are modifying an existing record.
                rChange = True
            End If

            Dim sSQL As String
            ' Hashtable order is unspecified, so the SET columns come out in no fixed order.
            ' Each pair stands alone, so the order does not matter.
            Dim myenumerator As IDictionaryEnumerator = m_UpdateHash.GetEnumerator()

            sSQL = "UPDATE [Insurance History] SET "

            ' Expecting key/value pairs in the update hash where...
            '   Key - is the field name
            '   Value - is the value to update
            Do While myenumerator.MoveNext()

                ' Numeric values don't need any special formatting;
                ' so we'll just put the original value in
                If IsNumeric(myenumerator.Value) = True AndAlso Not TypeOf myenumerator.Value Is String Then

                    sSQL &= myenumerator.Key & " = " & myenumerator.Value & ", "

                ElseIf TypeOf myenumerator.Value Is Date Then

                    ' An unset Date holds Date.MinValue, the same value as Nothing, and is
                    ' stored as NULL.
                    If myenumerator.Value = Nothing OrElse myenumerator.Value = Date.MinValue Then
                        sSQL &= myenumerator.Key & " = " & "null" & ", "
                    Else
                        sSQL &= myenumerator.Key & " = " & m_oDataClient.FormatDate(myenumerator.Value) & ", "
                    End If

                ElseIf myenumerator.Key = "Notes" AndAlso myenumerator.Value = "" OrElse TryCast(myenumerator.Value, String) = String.Empty Then

                    ' And binds tighter than Or, so the second test alone matches any empty
                    ' string. Every empty text field, not only Notes, is written as NULL.
                    sSQL &= myenumerator.Key & " = " & "null" & ", "
                Else

                    sSQL &= myenumerator.Key & " = " & CDataClientBase.Quote(myenumerator.Value) & ", "

                End If

            Loop

            ' This drops the trailing ", ". At least one entry is always present here, because
            ' the HasChanges test above returned early when the hash was empty.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)

            sSQL &= " WHERE HID=" & m_iHID

            m_oDataClient.ExecuteNonQuery(sSQL)

            ' The pending changes and the baseline are reset only after the statement
            ' succeeds. A failed write leaves them as they were, so the same Update can be
            ' retried.
            m_UpdateHash.Clear()

            ' A following Update now checks the database against the values just written, with
            ' the phones in the digits-only form that Load gives them.
            m_sProviderPhone = StringFormatting.MakeNumeric(m_sProviderPhone)
            m_sDoctorPhone = StringFormatting.MakeNumeric(m_sDoctorPhone)
            m_OriginalHashCode = Me.ToString.GetHashCode()

            bReturn = True

            m_bIsNew = False

        Catch ex As Exception
            ' an error occured, pass it on to the caller.
            Throw ex
        End Try

        Return bReturn

    End Function


    ''' <summary>
    '''  Deletes the object's existing values from the database
    ''' </summary>
    Public Function Delete() As Boolean Implements IDatabaseObject.Delete

        Dim bReturn As Boolean = False

        Try

            Dim sSql As String
            ' Only the row is removed. The fields, HID and the pending changes stay in memory,
            ' and IsNew turns True again.
            sSql = "DELETE FROM [Insurance History] WHERE HID = " & m_iHID

            m_oDataClient.ExecuteNonQuery(sSql)

            m_bIsNew = True
            bReturn = True

        Catch ex As Exception
            ' an error occured, pass it on to the caller.
            Throw ex
        End Try

        Return bReturn

    End Function


    ''' <summary>
    ''' Inserts a new record into the database with current object values.
    ''' </summary>
    ''' <returns>True if successful.</returns>
    Public Function Add() As Boolean Implements IDatabaseObject.Add

        Dim bReturn As Boolean = False

        Try

            ' Setting rNew through the property here makes m_brNew True before the VALUES list
            ' reads it. The hash entry it adds is cleared after the insert.
            If m_bIsReplica Then
                ' Set rNew flag to true if we are
                ' adding a new record.  This is the master replica.
                rNew = True

            End If

            Dim sSQL As String

            ' The column order here must match the order of the values appended below.
            sSQL = "INSERT INTO [Insurance History] (PersonID, InsuranceID, Provider, ProviderPhone, Doctor, DoctorPhone, [Date], Notes, UserID, SiteID, PolicyNumber, GrantID, rNew, rChange, "

            ' This strips the trailing ", " before the column list is closed.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)

            sSQL &= ") VALUES ("

            ' A zero ID is stored as NULL. Load leaves a NULL column at 0, so the value stays
            ' 0 when the row is read back.
            sSQL &= IIf(m_iPersonID <> 0, m_iPersonID, "Null") & ", "
            sSQL &= IIf(m_iInsuranceID <> 0, m_iInsuranceID, "Null") & ", "
            ' Comparing a string with Nothing treats "" as Nothing, so an empty string is
            ' stored as NULL. IIf evaluates both branches, so Quote is called even when Null
            ' is chosen.
            sSQL &= IIf(m_sProvider <> Nothing, CDataClientBase.Quote(m_sProvider), "Null") & ", "
            sSQL &= IIf(m_sProviderPhone <> Nothing, CDataClientBase.Quote(m_sProviderPhone), "Null") & ", "
            sSQL &= IIf(m_sDoctor <> Nothing, CDataClientBase.Quote(m_sDoctor), "Null") & ", "
            sSQL &= IIf(m_sDoctorPhone <> Nothing, CDataClientBase.Quote(m_sDoctorPhone), "Null") & ", "
            ' IIf evaluates both branches, so FormatDate also runs for an unset date, which is
            ' then stored as NULL.
            sSQL &= IIf(m_dDate <> Nothing, m_oDataClient.FormatDate(m_dDate, False), "Null") & ", "
            sSQL &= IIf(m_sNotes <> Nothing, CDataClientBase.Quote(m_sNotes), "Null") & ", "
            sSQL &= IIf(m_iUserID <> 0, m_iUserID, "Null") & ", "
            sSQL &= IIf(m_iSiteID <> 0, m_iSiteID, "Null") & ", "
            sSQL &= IIf(m_sPolicyNumber <> Nothing, CDataClientBase.Quote(m_sPolicyNumber), "Null") & ", "
            sSQL &= IIf(m_iGrantID <> 0, m_iGrantID, "Null") & ", "
            ' A False flag is written as 0.
            sSQL &= IIf(m_brNew, m_brNew, "0") & ", "
            sSQL &= IIf(m_brChange, m_brChange, "0") & ", "
            sSQL &= ""

            ' This removes the ", " after the last value.
            sSQL = sSQL.Remove(sSQL.Length - 2, 2)

            sSQL = sSQL & ")"

            ' The new row's key is read back with the insert.
            m_iHID = m_oDataClient.ExecuteInsert(sSQL)

            m_bIsNew = False

            m_UpdateHash.Clear()

            ' The baseline now includes the new HID, so a later Update checks against this
            ' inserted row, with the phones in the digits-only form that Load gives them.
            m_sProviderPhone = StringFormatting.MakeNumeric(m_sProviderPhone)
            m_sDoctorPhone = StringFormatting.MakeNumeric(m_sDoctorPhone)
            m_OriginalHashCode = Me.ToString.GetHashCode()

            bReturn = True

        Catch ex As Exception
            ' an error occured, pass it on to the caller.
            Throw ex
        End Try

        Return bReturn

    End Function

    ''' <summary>
    ''' Loads all information for the current instance passed in.
    ''' </summary>
    ''' <param name="_HID">Primary Key</param>
    ''' <returns>True if successful.</returns>
    Public Function Load(ByVal _HID As Integer) As Boolean Implements IDatabaseObject.Load

        Dim bReturn As Boolean = False

        Dim dReader As IDataReader = Nothing
        Dim sSQL As String

        Try
            ' Clear the current instance
            Clear()

            ' Clear runs first, so a missing row leaves the object empty and new, and a NULL
            ' column leaves its field at the default.
            sSQL = "SELECT * FROM [Insurance History] WHERE HID= " & _HID
            ' Get the values from the database

            dReader = m_oDataClient.ExecuteReader(sSQL)

            If dReader.Read Then


                ' HID has no setter, so it is assigned directly and never enters the update
                ' hash.
                If Not IsDBNull(dReader.Item("HID")) Then
                    m_iHID = CInt(dReader.Item("HID"))
                End If

                If Not IsDBNull(dReader.Item("PersonID")) Then
                    PersonID = CInt(dReader.Item("PersonID"))
                End If

                If Not IsDBNull(dReader.Item("InsuranceID")) Then
                    InsuranceID = CInt(dReader.Item("InsuranceID"))
                End If

                If Not IsDBNull(dReader.Item("Provider")) Then
                    Provider = CStr(dReader.Item("Provider"))
                End If

                If Not IsDBNull(dReader.Item("ProviderPhone")) Then
                    ' The phone columns pass through MakeNumeric, so the value held in memory
                    ' may differ from the stored text. The Update check reloads through this
                    ' same path, so both copies see the same conversion.
                    ProviderPhone = fenvibex.DataTools.StringFormatting.MakeNumeric(CStr(dReader.Item("ProviderPhone")))
                End If

                If Not IsDBNull(dReader.Item("Doctor")) Then
                    Doctor = CStr(dReader.Item("Doctor"))
                End If

                If Not IsDBNull(dReader.Item("DoctorPhone")) Then
                    DoctorPhone = fenvibex.DataTools.StringFormatting.MakeNumeric(CStr(dReader.Item("DoctorPhone")))
                End If

                If Not IsDBNull(dReader.Item("Date")) Then
                    [Date] = CDate(dReader.Item("Date"))
                End If

                If Not IsDBNull(dReader.Item("Notes")) Then
                    Notes = CStr(dReader.Item("Notes"))
                End If

                If Not IsDBNull(dReader.Item("UserID")) Then
                    UserID = CInt(dReader.Item("UserID"))
                End If

                If Not IsDBNull(dReader.Item("SiteID")) Then
                    SiteID = CInt(dReader.Item("SiteID"))
                End If

                If Not IsDBNull(dReader.Item("PolicyNumber")) Then
                    PolicyNumber = CStr(dReader.Item("PolicyNumber"))
                End If

                If Not IsDBNull(dReader.Item("GrantID")) Then
                    GrantID = CInt(dReader.Item("GrantID"))
                End If

                If Not IsDBNull(dReader.Item("rNew")) Then
                    rNew = CBool(dReader.Item("rNew"))
                End If

                If Not IsDBNull(dReader.Item("rChange")) Then
                    rChange = CBool(dReader.Item("rChange"))
                End If

                ' Load assigns through the property setters, which record every non-empty
                ' column in the update hash and raise the Changed events. Clearing the hash
                ' here keeps HasChanges False right after a load.
                m_UpdateHash.Clear()
                ' This baseline is what Update compares against. It is taken after the hash is
                ' cleared and after every field is set, so it covers the whole loaded row.
                m_OriginalHashCode = Me.ToString.GetHashCode()
                m_bIsNew = False

                ' Everything executed properly, return true.
                bReturn = True

            End If

        Catch ex As Exception
            ' an error occured, pass it on to the caller.
            Throw ex
        Finally
            ' The reader is closed on both success and failure, because the data client
            ' connection may still be needed by the caller.
            If dReader IsNot Nothing Then
                If dReader.IsClosed = False Then
                    dReader.Close()
                End If
                dReader = Nothing
            End If
        End Try


        Return bReturn

    End Function


#Region "Events."

    ''' <summary>
    '''  Raised after the PersonID field has been changed.
    ''' </summary>
    Public Event PersonIDChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the InsuranceID field has been changed.
    ''' </summary>
    Public Event InsuranceIDChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the Provider field has been changed.
    ''' </summary>
    Public Event ProviderChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the ProviderPhone field has been changed.
    ''' </summary>
    Public Event ProviderPhoneChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the Doctor field has been changed.
    ''' </summary>
    Public Event DoctorChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the DoctorPhone field has been changed.
    ''' </summary>
    Public Event DoctorPhoneChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the Date field has been changed.
    ''' </summary>
    Public Event DateChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the Notes field has been changed.
    ''' </summary>
    Public Event NotesChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the UserID field has been changed.
    ''' </summary>
    Public Event UserIDChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the SiteID field has been changed.
    ''' </summary>
    Public Event SiteIDChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the PolicyNumber field has been changed.
    ''' </summary>
    Public Event PolicyNumberChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the GrantID field has been changed.
    ''' </summary>
    Public Event GrantIDChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the rNew field has been changed.
    ''' </summary>
    Public Event rNewChanged As System.EventHandler

    ''' <summary>
    '''  Raised after the rChange field has been changed.
    ''' </summary>
    Public Event rChangeChanged As System.EventHandler

#End Region

    ''' <summary>
    ''' Determines whether the object has field changes to save.
    ''' </summary>
    ''' <returns>True if the object has field changes to save</returns>
    Public ReadOnly Property HasChanges() As Boolean Implements IDatabaseObject.HasChanges
        Get
            ' Check to see if any fields were updated.
            HasChanges = (m_UpdateHash.Count <> 0)
        End Get
    End Property


    ''' <summary>
    ''' Determines whether the object has not yet been persisted (or created).  It is also
    '''       True again after a delete occured on the object.
    ''' </summary>
    ''' <returns>True if the object is new.</returns>
    Public ReadOnly Property IsNew() As Boolean Implements IDatabaseObject.IsNew
        Get
            Return m_bIsNew
        End Get
    End Property

    ' Constructor
    Public Sub New(ByRef _oDataClient As CDataClientBase, _
                   ByRef _bIsReplica As Boolean)

        ' Set the current database context
        m_oDataClient = _oDataClient

        ' Create an instance of an update hash to keep track
        ' all update values.
        m_UpdateHash = New Hashtable

        ' Only the replica flag is kept. It decides whether Add sets rNew and whether Update
        ' sets rChange.
        m_bIsReplica = _bIsReplica

        m_bIsNew = True
    End Sub

    Public Sub New(ByRef _oDataClient As CDataClientBase, _
                   ByRef _bIsReplica As Boolean, _
                   ByVal _PersonID As Integer, _
                   ByVal _IntakeDate As Date, _
                   ByVal _UserId As Integer)
        Me.New(_oDataClient, _bIsReplica)
        ' These are set through the m_ variables, so HasChanges stays False and no event is
        ' raised. Add still writes them, because it reads the fields directly.
        m_iUserID = _UserId
        m_dDate = _IntakeDate
        m_iPersonID = _PersonID
    End Sub
End Class
