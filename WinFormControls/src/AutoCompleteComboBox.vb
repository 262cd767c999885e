Imports fenvibex.DataTools

''' <summary>
''' A combo box that completes what is typed from its own items. It is filled from a query whose
''' first column is the value and whose second column is the text shown.
''' </summary>
Public Class AutoCompleteComboBox
    Inherits ComboBox

    ''' <summary>
    ''' Raised when a function key (F1 to F24) is released in the box, so that a form's shortcut
    ''' keys also work while the box has the focus.
    ''' </summary>
    Public Event FunctionKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)

    Private m_BorderStyle As BorderStyle = BorderStyle.Fixed3D

    Public Sub New()
        MyBase.New()
        Me.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Me.AutoCompleteSource = AutoCompleteSource.ListItems
    End Sub

    ''' <summary>
    ''' None draws the box flat.
    ''' </summary>
    <System.ComponentModel.DefaultValue(GetType(BorderStyle), "Fixed3D")> _
    Public Property BorderStyle() As BorderStyle
        Get
            Return m_BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            m_BorderStyle = value
            Me.FlatStyle = If(value = BorderStyle.None, FlatStyle.Flat, FlatStyle.Standard)
        End Set
    End Property

    ''' <summary>
    ''' Replaces the items with one cComboBoxItem per row of the query (column 0 the value, column 1
    ''' the text), after a blank item with blankValue and blankText when addBlank is set.
    ''' </summary>
    Public Sub Fill(ByVal dataClient As CDataClientBase, ByVal sql As String, ByVal addBlank As Boolean, ByVal blankValue As Integer, ByVal blankText As String)
        Dim items As New List(Of cComboBoxItem)
        If addBlank Then items.Add(New cComboBoxItem(blankValue, blankText))
        For Each row As DataRow In dataClient.FillTable(sql).Rows
            items.Add(New cComboBoxItem(row(0), row(1).ToString))
        Next

        Me.DataSource = Nothing
        Me.Items.Clear()
        Me.DisplayMember = "Display"
        Me.ValueMember = "Value"
        Me.DataSource = items
    End Sub

    ''' <summary>
    ''' The index of the first item whose Value equals the given value, compared as numbers, or -1.
    ''' </summary>
    Public Function FindByValue(ByVal value As Object) As Integer
        For i As Integer = 0 To Me.Items.Count - 1
            Dim itm As Object = Me.Items(i)
            If (TypeOf itm Is cComboBoxItem OrElse TypeOf itm Is cComboBoxDecimalItem) AndAlso itm.Value = value Then Return i
        Next
        Return -1
    End Function

    Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
        MyBase.OnKeyUp(e)
        If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F24 Then RaiseEvent FunctionKeyUp(Me, e)
    End Sub
End Class
