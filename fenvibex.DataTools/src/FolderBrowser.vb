Imports System.Windows.Forms

''' <summary>
''' Asks the user for a folder, in a dialog owned by the window whose handle it is given.
''' </summary>
Public Class FolderBrowser

    Private ReadOnly m_owner As IntPtr

    Public Property Title As String
    Public Property ShowStatus As Boolean
    Public Property NewUI As Boolean

    Public Sub New(ByVal ownerHandle As IntPtr)
        m_owner = ownerHandle
    End Sub

    ''' <summary>
    ''' Returns the folder chosen, or an empty string when the user cancels.
    ''' </summary>
    Public Function Browse(ByVal startPath As String) As String
        Return DoBrowse(startPath)
    End Function

    Protected Overridable Function DoBrowse(ByVal startPath As String) As String
        Using dlg As New FolderBrowserDialog()
            dlg.Description = Title
            dlg.ShowNewFolderButton = NewUI
            If Not String.IsNullOrEmpty(startPath) Then dlg.SelectedPath = startPath
            If dlg.ShowDialog(Control.FromHandle(m_owner)) = DialogResult.OK Then
                Return dlg.SelectedPath
            End If
        End Using
        Return String.Empty
    End Function

End Class
