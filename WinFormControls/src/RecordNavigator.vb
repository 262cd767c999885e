Imports fenvibex.DataTools

''' <summary>
''' A binding navigator over a list of IDatabaseObject records. Leaving a record that has changes
''' saves it (a new record is added to the database; for a stored one the user is asked unless
''' AutoSave is set), and a record moved to is reloaded from the database when ReloadOnNavigate is
''' set. The changes of the record shown are checked again when the form closes.
''' </summary>
Public Class RecordNavigator
    Inherits BindingNavigator

    Private WithEvents m_Source As BindingSource
    Private WithEvents m_Form As Form
    Private m_Previous As IDatabaseObject
    Private m_bAutoSave As Boolean = False
    Private m_bReloadOnNavigate As Boolean = False
    Private WithEvents btnSave As New ToolStripButton("Save")
    Private WithEvents btnReload As New ToolStripButton("Reload")

    Public Sub New()
        MyBase.New(True)
        Me.Items.AddRange(New ToolStripItem() {btnSave, btnReload})
    End Sub

    Public Property AutoSave() As Boolean
        Get
            Return m_bAutoSave
        End Get
        Set(ByVal value As Boolean)
            m_bAutoSave = value
        End Set
    End Property

    Public Property ReloadOnNavigate() As Boolean
        Get
            Return m_bReloadOnNavigate
        End Get
        Set(ByVal value As Boolean)
            m_bReloadOnNavigate = value
        End Set
    End Property

    Public Property ShowAddNewButton() As Boolean
        Get
            Return Me.AddNewItem.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.AddNewItem.Visible = value
        End Set
    End Property

    Public Property ShowDeleteButton() As Boolean
        Get
            Return Me.DeleteItem.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.DeleteItem.Visible = value
        End Set
    End Property

    Public Property ShowSaveButton() As Boolean
        Get
            Return btnSave.Visible
        End Get
        Set(ByVal value As Boolean)
            btnSave.Visible = value
        End Set
    End Property

    Public Property ShowReloadButton() As Boolean
        Get
            Return btnReload.Visible
        End Get
        Set(ByVal value As Boolean)
            btnReload.Visible = value
        End Set
    End Property

    Public Shadows Property BindingSource() As BindingSource
        Get
            Return MyBase.BindingSource
        End Get
        Set(ByVal value As BindingSource)
            MyBase.BindingSource = value
            m_Source = value
            m_Previous = CurrentItem()
        End Set
    End Property

    Private Function CurrentItem() As IDatabaseObject
        If m_Source Is Nothing Then Return Nothing
        Return TryCast(m_Source.Current, IDatabaseObject)
    End Function

    ''' <summary>
    ''' Adds the record to the list and moves to it. The record shown is left, so its changes are
    ''' saved first, as on any move: a list keyed by ID would put the new record in the place of an
    ''' unsaved one, as both have ID 0.
    ''' </summary>
    Public Sub Add(ByVal item As IDatabaseObject)
        Dim shown As IDatabaseObject = CurrentItem()
        If shown IsNot Nothing AndAlso Not SaveItem(shown, True) AndAlso Not shown.IsNew Then shown.ReLoad()
        m_Source.Position = m_Source.Add(item)
    End Sub

    ''' <summary>
    ''' After the user agrees, deletes the record shown from the database (a new one is only
    ''' dropped) and from the list. When the list is left empty, newItem is added in its place.
    ''' </summary>
    Public Sub DeleteCurrentItem(ByVal newItem As IDatabaseObject)
        Dim item As IDatabaseObject = CurrentItem()
        If item Is Nothing Then Return
        If MessageBox.Show(Me.FindForm, "Are you sure you want to delete the current record?", "Delete Record", _
                           MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

        If Not item.IsNew AndAlso Not item.Delete() Then Return
        m_Previous = Nothing
        m_Source.Remove(item)
        If m_Source.Count = 0 Then Add(newItem)
    End Sub

    ''' <summary>
    ''' Saves the changes of the record shown (or of every record when checkAll is set). A new
    ''' record is added to the database; for a stored one the user is asked first when promptUser is
    ''' set. An answer of No leaves the record unsaved and, when reloadOnDiscard is set, reloads it.
    ''' Returns False when a change is left unsaved.
    ''' </summary>
    Public Function CheckForChanges(ByVal promptUser As Boolean, ByVal reloadOnDiscard As Boolean, ByVal checkAll As Boolean) As Boolean
        If m_Source Is Nothing Then Return True
        m_Source.EndEdit()
        Dim items As New List(Of IDatabaseObject)
        If checkAll Then
            For Each obj As Object In m_Source.List
                If TypeOf obj Is IDatabaseObject Then items.Add(obj)
            Next
        ElseIf CurrentItem() IsNot Nothing Then
            items.Add(CurrentItem())
        End If

        Dim allSaved As Boolean = True
        For Each item As IDatabaseObject In items
            If Not SaveItem(item, promptUser) Then
                allSaved = False
                If reloadOnDiscard AndAlso Not item.IsNew Then item.ReLoad()
            End If
        Next
        Return allSaved
    End Function

    Private Function SaveItem(ByVal item As IDatabaseObject, ByVal promptUser As Boolean) As Boolean
        If Not item.HasChanges Then Return True
        If item.IsNew Then
            ' A list keyed by ID holds a new record under ID 0, so once added it is set again in its
            ' place under its own ID.
            Dim index As Integer = m_Source.IndexOf(item)
            If Not item.Add() Then Return False
            If index > -1 Then m_Source(index) = item
            Return True
        End If
        If promptUser AndAlso Not m_bAutoSave AndAlso _
            MessageBox.Show(Me.FindForm, "Do you wish to save changes that have been made?", "Save Changes", _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return False
        Return item.Update()
    End Function

    Private Sub m_Source_CurrentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Source.CurrentChanged
        Dim item As IDatabaseObject = CurrentItem()
        If item Is m_Previous Then Return
        If m_Previous IsNot Nothing AndAlso m_Source.IndexOf(m_Previous) > -1 Then
            If Not SaveItem(m_Previous, True) AndAlso Not m_Previous.IsNew Then m_Previous.ReLoad()
        End If
        m_Previous = item
        If m_bReloadOnNavigate AndAlso item IsNot Nothing AndAlso Not item.IsNew Then
            item.ReLoad()
            m_Source.ResetCurrentItem()
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        CheckForChanges(False, False, False)
    End Sub

    Private Sub btnReload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReload.Click
        Dim item As IDatabaseObject = CurrentItem()
        If item Is Nothing OrElse item.IsNew Then Return
        item.ReLoad()
        m_Source.ResetCurrentItem()
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        m_Form = Me.FindForm
    End Sub

    Private Sub m_Form_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles m_Form.FormClosing
        If Not e.Cancel Then CheckForChanges(True, False, False)
    End Sub
End Class
