Imports System.Windows.Forms
Imports fenvibex.DataTools

''' <summary>
''' Grid column for editing dates with a picker: each constructor sets a
''' DataGridViewDateTimePickerCell as the template, passing on any format and up-down choice, and
''' the CellTemplate setter rejects other cell types.
''' </summary>
Public Class DataGridViewDateTimePickerColumn

    Inherits DataGridViewTextBoxColumn

    Sub New()

        MyBase.New( )
        Me.CellTemplate = New DataGridViewDateTimePickerCell( )

    End Sub

    Public Sub New(dateFormat As String, Optional showUpDown As Boolean = False)

        MyBase.New( )
        ' The format string becomes the template cell's Style.Format, which the cell uses as both
        ' display format and picker pattern.
        Me.CellTemplate = New DataGridViewDateTimePickerCell(dateFormat, showUpDown)

    End Sub

    ''' <summary>
    ''' Both constructors assign through this override, so their templates also pass the type check.
    ''' </summary>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(value As DataGridViewCell)

            ' A null template passes this check. A value that is not a
            ' DataGridViewDateTimePickerCell throws InvalidCastException.
            If value IsNot Nothing AndAlso Not GetType(DataGridViewDateTimePickerCell).IsAssignableFrom(value.[GetType]( )) Then

                Throw New InvalidCastException("Must be a DataGridViewDateTimePickerCell")

            End If

            MyBase.CellTemplate = value

        End Set
    End Property
End Class
