Imports System.Windows.Forms

''' <summary>
''' A text column whose cells take numbers only (DataGridViewNumberTextCell).
''' </summary>
Public Class DataGridViewNumberTextColumn

    Inherits DataGridViewTextBoxColumn

    Sub New()

        MyBase.New( )
        Me.CellTemplate = New DataGridViewNumberTextCell( )

    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(value As DataGridViewCell)

            ' A null template passes this check. A value that is not a
            ' DataGridViewNumberTextCell throws InvalidCastException.
            If value IsNot Nothing AndAlso Not GetType(DataGridViewNumberTextCell).IsAssignableFrom(value.[GetType]( )) Then

                Throw New InvalidCastException("Must be a DataGridViewNumberTextCell")

            End If

            MyBase.CellTemplate = value

        End Set
    End Property
End Class
