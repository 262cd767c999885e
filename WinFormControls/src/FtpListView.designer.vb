<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FtpListView
    Inherits System.Windows.Forms.ListView

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.columnName = New System.Windows.Forms.ColumnHeader()
        Me.columnSize = New System.Windows.Forms.ColumnHeader()
        Me.columnCreated = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        '
        'columnName
        '
        Me.columnName.Text = "Name"
        '
        'columnSize
        '
        Me.columnSize.Text = "Size"
        Me.columnSize.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'columnCreated
        '
        Me.columnCreated.Text = "Created"
        Me.columnCreated.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'FtpListView
        '
        Me.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnName, Me.columnSize, Me.columnCreated})
        Me.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FullRowSelect = True
        Me.HideSelection = False
        Me.MultiSelect = False
        Me.View = System.Windows.Forms.View.Details
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents columnName As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnCreated As System.Windows.Forms.ColumnHeader
End Class
