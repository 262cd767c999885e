' Defines part of a person record that takes part in the data layer through IDatabaseObject. It
' holds personal fields, a data client, an update table, history collections, and keyword and
' mailing-list datasets. Each personal field has its own change event. Identity rests on PersonID:
' UniqueIdentifier returns it, and ReLoad uses it to clear and refill the object.
Imports fenvibex.DataTools
Imports System.Data
Partial Public Class cPerson
    Implements IDatabaseObject

#Region "Private Member Variables"
    Private m_dDOB As Date
    Private m_iEthnicID As Integer
    Private m_bIsReplica As Boolean

#End Region

#Region "Events"
    Public Event UniqueIdentifierChanged As EventHandler
    Public Event FirstNameChanged As EventHandler
    Public Event LastNameChanged As EventHandler
    Public Event AddressChanged As EventHandler
    Public Event Address2Changed As EventHandler
    Public Event CityChanged As EventHandler
    Public Event StateIDChanged As EventHandler
    Public Event ZipCodeChanged As EventHandler
    Public Event Zip9Changed As EventHandler
    Public Event CountyIDChanged As EventHandler
    Public Event EZFlagChanged As EventHandler
    Public Event ADPChanged As EventHandler
    Public Event WorkPhoneChanged As EventHandler
    Public Event ExtensionChanged As EventHandler
    Public Event TTYChanged As EventHandler
    Public Event FaxChanged As EventHandler
    Public Event CellPhoneChanged As EventHandler
    Public Event HomePhoneChanged As EventHandler
    Public Event EmailChanged As EventHandler
    Public Event SSNChanged As EventHandler
    Public Event DOBChanged As EventHandler
    Public Event AgeChanged As EventHandler
    Public Event GenderChanged As EventHandler
    Public Event OrganizationIDChanged As EventHandler
#End Region

#Region "Private Variables And Properties"
    Private m_oDataClient As CDataClientBase
    Private m_UpdateHash As Hashtable
    ''' <summary>
    ''' Starts as True, so a newly constructed person counts as new until other code changes the
    ''' flag.
    ''' </summary>
    Private m_bIsNew As Boolean = True
    Private m_CaseNotes As cColConsumerHistory
    Private m_Goals As cColConsumerGoalHistory
    Private m_EmploymentHistory As cColEmploymentHistory
    Private m_EducationHistory As cColEducationHistory
    Private m_HousingHistory As cColHousingHistory
    Private m_IncomeHistory As cColIncomeHistory
    Private m_Referrals As cColReferral
    Private m_DomesticStatus As cColDomesticStatus
    Private m_InsuranceHistory As cColInsuranceHistory
    Private m_VRHistory As cColVRHistory
    Private m_AttendantHistory As cColAttendantHistory
    Private m_TransportationHistory As cColTransportationHistory
    Private m_AssisEquip As cColAssisEquipment
    Private m_dsKeywords As DataSet
    Private m_dsMailingLists As DataSet


#End Region

#Region "Public Functions and Properties"
    Public ReadOnly Property UniqueIdentifier As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return PersonID
        End Get
    End Property

    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' When PersonID is 0, ReLoad does nothing, so the object is neither cleared nor loaded.
        If Me.PersonID <> 0 Then
            ' The ID is copied to a local before Clear runs, so Load still gets it even if Clear
            ' resets PersonID.
            Dim iPersonID As Integer
            iPersonID = Me.PersonID
            Me.Clear()
            Me.Load(iPersonID)
        End If
    End Sub

    Public Overloads Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        ' Two objects whose ToString text matches get the same hash code, so this value changes
        ' whenever the ToString output changes.
        Return ToString().GetHashCode()
    End Function
#End Region

End Class
