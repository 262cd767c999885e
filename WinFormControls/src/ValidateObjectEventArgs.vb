' Carries a database object and its row index to handlers, with IsValid starting True so that a
' handler can reject the object.
Imports System.Windows.Forms
Imports fenvibex.DataTools

Public Class ValidateObjectEventArgs
    Inherits EventArgs

    Public RowIndex As Integer
    Public DbObject As IDatabaseObject
    Public IsValid As Boolean = True

    Sub New(ByVal DbObj As IDatabaseObject, ByVal index As Integer)
        DbObject = DbObj
        RowIndex = index
    End Sub
End Class
