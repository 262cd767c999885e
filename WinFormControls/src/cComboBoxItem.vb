Imports fenvibex.DataTools

''' <summary>
''' A list item: a value and the text shown for it. Bound lists use ValueMember "Value" and
''' DisplayMember "Display".
''' </summary>
Public MustInherit Class cComboBoxItemBase(Of T)
    Private m_Value As T
    Private m_Display As String

    Protected Sub New(ByVal value As T, ByVal display As String)
        m_Value = value
        m_Display = display
    End Sub

    Public ReadOnly Property Value() As T
        Get
            Return m_Value
        End Get
    End Property

    Public ReadOnly Property Display() As String
        Get
            Return m_Display
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return m_Display
    End Function
End Class

''' <summary>
''' A list item with an integer value, such as a record's ID.
''' </summary>
Public Class cComboBoxItem
    Inherits cComboBoxItemBase(Of Integer)

    Public Sub New(ByVal value As Integer, ByVal display As String)
        MyBase.New(value, display)
    End Sub

    ''' <summary>
    ''' One item per row of the query, taking the value and the text from the named columns. The
    ''' blank item, when asked for, comes first with the value 0.
    ''' </summary>
    Public Shared Function GetDataSource(ByVal dataClient As CDataClientBase, ByVal sql As String, ByVal valueColumn As String, ByVal displayColumn As String, ByVal addBlank As Boolean, ByVal blankText As String) As List(Of cComboBoxItem)
        Dim items As New List(Of cComboBoxItem)
        If addBlank Then items.Add(New cComboBoxItem(0, blankText))
        For Each row As DataRow In dataClient.FillTable(sql).Rows
            items.Add(New cComboBoxItem(row(valueColumn), row(displayColumn).ToString))
        Next
        Return items
    End Function
End Class

''' <summary>
''' A list item with a decimal value, such as hours.
''' </summary>
Public Class cComboBoxDecimalItem
    Inherits cComboBoxItemBase(Of Decimal)

    Public Sub New(ByVal value As Decimal, ByVal display As String)
        MyBase.New(value, display)
    End Sub
End Class
