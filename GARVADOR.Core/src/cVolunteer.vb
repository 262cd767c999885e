' Defines the fields of a volunteer record that is handled as an IDatabaseObject: a person ID, a
' long run of yes/no answers grouped by letter (A through G), an HID key and two flags. Its
' identity comes from HID, both through UniqueIdentifier and through ReLoad, which clears the
' object and loads it again under the same key. The hash code is built from the object's ToString
' text. Each field also gets a matching Changed event, and the class keeps per-instance
' data-access state.
Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject

#Region " Member Variables "

	''' <summary>
	''' Each Boolean field below holds one yes/no answer; the letter and number in the name place it
	''' in its group.
	''' </summary>
	Private m_iPersonID As Integer
	Private m_bQuestionA1 As Boolean
	Private m_bQuestionA2 As Boolean
	Private m_bQuestionA3 As Boolean
	Private m_bQuestionA4 As Boolean
	Private m_bQuestionA5 As Boolean
	Private m_bQuestionA6 As Boolean
	Private m_bQuestionA7 As Boolean
	Private m_bQuestionA8 As Boolean
	Private m_bQuestionA9 As Boolean
	Private m_bQuestionA10 As Boolean
	Private m_bQuestionB1 As Boolean
	Private m_bquestionB2 As Boolean
	Private m_bQuestionb3 As Boolean
	Private m_bquestionb4 As Boolean
	Private m_bquestionb5 As Boolean
	Private m_bquestionb6 As Boolean
	Private m_bquestionb7 As Boolean
	Private m_bquestionb8 As Boolean
	Private m_bquestionb9 As Boolean
	Private m_bquestionb10 As Boolean
	Private m_bquestionb11 As Boolean
	Private m_bquestionc1 As Boolean
	Private m_bquestionc2 As Boolean
	Private m_bquestionc3 As Boolean
	Private m_bquestionc4 As Boolean
	Private m_bquestionc5 As Boolean
	Private m_bquestionc6 As Boolean
	Private m_bquestiond1 As Boolean
	Private m_bquestiond2 As Boolean
	Private m_bquestiond3 As Boolean
	Private m_bquestiond4 As Boolean
	Private m_bquestiond5 As Boolean
	Private m_bquestiond6 As Boolean
	Private m_bquestione1 As Boolean
	Private m_bquestione2 As Boolean
	Private m_bquestione3 As Boolean
	Private m_bquestione4 As Boolean
	Private m_bquestione6 As Boolean
	Private m_bquestione7 As Boolean
	Private m_bquestione8 As Boolean
	Private m_bquestione9 As Boolean
	Private m_bquestione10 As Boolean
	Private m_bquestione11 As Boolean
	Private m_bquestione12 As Boolean
	Private m_bquestione13 As Boolean
	Private m_bquestione14 As Boolean
	Private m_bquestione15 As Boolean
	Private m_bquestionf1 As Boolean
	Private m_bquestionf2 As Boolean
	Private m_bquestionf3 As Boolean
	Private m_bquestionf4 As Boolean
	Private m_bquestionf5 As Boolean
	Private m_bquestionf6 As Boolean
	Private m_bquestiong1 As Boolean
	Private m_bquestiong2 As Boolean
	Private m_bquestiong3 As Boolean
	Private m_bquestiong4 As Boolean
	Private m_bquestiong5 As Boolean
	Private m_bquestiong6 As Boolean
	Private m_bquestiong7 As Boolean
	Private m_bquestiong8 As Boolean
	Private m_iHID As Integer
	Private m_brNew As Boolean
	Private m_brchange As Boolean

#End Region ' Member Variables

#Region " Default "

    ''' <summary>
    ''' Returns HID, so the interface sees the same key that ReLoad uses.
    ''' </summary>
    Public ReadOnly Property UniqueIdentifier() As Integer Implements IDatabaseObject.UniqueIdentifier
        Get
            Return HID
        End Get
    End Property

    Public Sub ReLoad() Implements IDatabaseObject.ReLoad
        ' An HID of 0 counts as no stored record, so there is nothing to reload and the current
        ' field values are left as they are.
        If (HID = 0) Then Exit Sub
        ' HID is copied into a local before Clear runs, so Load receives the key read before
        ' anything was cleared.
        Dim iTempID As Integer = HID
        Clear()
        Load(iTempID)
    End Sub

    ''' <summary>
    ''' The hash follows the ToString text, so any change to that text changes the hash; an object
    ''' stored in a hash-keyed collection can then no longer be found there.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer Implements IDatabaseObject.GetHashCode
        Return Me.ToString.GetHashCode
    End Function

    ''' <summary>
    ''' Each event is named after the field it reports on and uses the standard EventHandler
    ''' signature.
    ''' </summary>
    Public Event PersonIDChanged As EventHandler
    Public Event QuestionA1Changed As EventHandler
    Public Event QuestionA2Changed As EventHandler
    Public Event QuestionA3Changed As EventHandler
    Public Event QuestionA4Changed As EventHandler
    Public Event QuestionA5Changed As EventHandler
    Public Event QuestionA6Changed As EventHandler
    Public Event QuestionA7Changed As EventHandler
    Public Event QuestionA8Changed As EventHandler
    Public Event QuestionA9Changed As EventHandler
    Public Event QuestionA10Changed As EventHandler
    Public Event QuestionB1Changed As EventHandler
    Public Event questionB2Changed As EventHandler
    Public Event Questionb3Changed As EventHandler
    Public Event questionb4Changed As EventHandler
    Public Event questionb5Changed As EventHandler
    Public Event questionb6Changed As EventHandler
    Public Event questionb7Changed As EventHandler
    Public Event questionb8Changed As EventHandler
    Public Event questionb9Changed As EventHandler

    Private m_oDataClient As CDataClientBase
    Private m_UpdateHash As Hashtable
    Private m_bIsNew As Boolean
    Private m_ds As DataSet

#End Region ' Default

End Class
