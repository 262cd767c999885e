' Declares change-notification events for a person record and exposes its ID, the date it was
' first entered, a combined full name, and first and last name properties. DateEntered runs a
' database query through m_oDataClient each time it is read. The name setters store each changed
' value in m_UpdateHash under the property's name and then raise that property's change event, so
' the hash holds the latest value of every modified field.
Option Explicit On

Imports System
Imports fenvibex.DataTools

Partial Public Class cPerson
    Implements fenvibex.DataTools.IDatabaseObject

#Region " Private Instance Variables - cPeople "

    ' CFIS Name Data

    Public Event PositionIDChanged As EventHandler
    Public Event ContactIDChanged As EventHandler
    Public Event DisabilityIDChanged As EventHandler
    Public Event GrantIDChanged As EventHandler
    Public Event SevereChanged As EventHandler
    Public Event EthnicIDChanged As EventHandler

    Public Event HispanicChanged As EventHandler
    Public Event CommFormatIDChanged As EventHandler
    Public Event VeteranChanged As EventHandler
    Public Event VoterChanged As EventHandler
    Public Event NotesChanged As EventHandler
    Public Event FNCodeChanged As EventHandler
    Public Event EmployedFlagChanged As EventHandler
    Public Event UserIDChanged As EventHandler
    Public Event SiteIDChanged As EventHandler
    Public Event ILPCheckChanged As EventHandler
    Public Event ILPWaiverChanged As EventHandler
    Public Event EnglishPChanged As EventHandler
    Public Event SpecialLanguageIDChanged As EventHandler
    Public Event TitleIDChanged As EventHandler
    Public Event NewPIDChanged As EventHandler
    Public Event rNewChanged As EventHandler
    Public Event rChangeChanged As EventHandler
    Public Event UpdateCounterChanged As EventHandler
    Public Event EstimatedDOBChanged As EventHandler
    Public Event cHomelessChanged As EventHandler
    Public Event KeywordsChanged As EventHandler
    Public Event MailingListsChanged As EventHandler

#End Region

#Region " Public Instance Properties - cPerson"
    Public ReadOnly Property PersonID() As Int32
        Get
            Return m_iPersonID
        End Get
    End Property

    Public ReadOnly Property DateEntered() As Date
        Get
            ' Defaults to the current time, which is returned when PersonID is not positive or the
            ' query yields DBNull or Nothing.
            Dim dt As DateTime = Date.Now()
            If (Me.PersonID > 0) Then
                ' Asks for the Date of this person's history row whose code is the initial-entry
                ' history code; both values are concatenated into the SQL text.
                Dim d As Object = Me.m_oDataClient.ExecuteScalar("SELECT [Consumer History].Date From [Consumer History] WHERE ( ([Consumer History].HistoryCodeID = " & Constants.HistoryCodes.InitialEntry & ") And ([Consumer History].PersonID = " & Me.PersonID & ") )")
                If (Not IsDBNull(d)) Then
                    If (d <> Nothing) Then
                        dt = Convert.ToDateTime(d)
                    End If
                End If
            End If

            Return dt
        End Get
    End Property
#End Region

#Region " Public Instance Properties - ICfs Data Access"

#Region " DERIVED FIELDS "
    ' Note: Derived fields are created by combining various cPerson Fields.
    Public ReadOnly Property FullName(Optional ByVal reverseFirstLast As Boolean = False) As String
        Get
            Dim returnString As String
            Dim parsedString As String = String.Empty

            ' VB string comparison treats Nothing and an empty string as equal, so an empty first
            ' name is skipped just like Nothing.
            If FirstName <> Nothing Then
                parsedString = Me.FirstName.Trim()
            End If

            If LastName <> Nothing Then
                ' With no first name this starts with a space, e.g. LastName "Lee" gives " Lee",
                ' which the Trim below turns into "Lee"; FirstName " Ann " and LastName "Lee" give
                ' "Ann Lee".
                parsedString = parsedString & " " & Me.LastName.Trim()
            End If

            ' Names that are only whitespace produce String.Empty rather than spaces.
            If parsedString.Trim.Length > 0 Then
                returnString = parsedString.Trim
            Else
                returnString = String.Empty
            End If

            Return returnString
        End Get
    End Property
#End Region    ' DERIVED FIELDS

    Public Property FirstName() As String
        Get
            Return m_sFirstName
        End Get
        Set(ByVal value As String)
            ' Because Nothing equals an empty string here, replacing Nothing with "" neither
            ' records a change nor raises the event.
            If m_sFirstName <> value Then
                m_sFirstName = value
                ' Keyed by property name, so repeated edits overwrite one entry and Add never runs
                ' twice for the same key.
                If Me.m_UpdateHash.ContainsKey("FirstName") Then
                    Me.m_UpdateHash.Item("FirstName") = Me.m_sFirstName
                Else
                    Me.m_UpdateHash.Add("FirstName", Me.m_sFirstName)
                End If
                ' Raised after the hash is updated, so handlers already see the new value both in
                ' the property and in the pending changes.
                RaiseEvent FirstNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property    '- FirstName()

    Public Property LastName() As String
        Get
            Return m_sLastName
        End Get
        Set(ByVal value As String)
            ' Follows the same change-detection and recording rules as FirstName.
            If m_sLastName <> value Then
                m_sLastName = value
                If Me.m_UpdateHash.ContainsKey("LastName") Then
                    Me.m_UpdateHash.Item("LastName") = Me.m_sLastName
                Else
                    Me.m_UpdateHash.Add("LastName", Me.m_sLastName)
                End If
                RaiseEvent LastNameChanged(Me, New EventArgs)
            End If
        End Set
    End Property    '- LastName()

#End Region

End Class    ' Class cPerson
