Imports System.Windows.Forms
Imports fenvibex.DataTools

Public Class DataGridViewPasswordColumn

    Inherits DataGridViewTextBoxColumn

    ''' <summary>
    ''' These two fields are set by the encrypted constructor and not read in this class.
    ''' </summary>
    Private m_bEncrypted As Boolean = False
    Private m_EncryptionAlgorithm As CSecurity.SymmectricProviders = CSecurity.SymmectricProviders.Rijndael

    Sub New()

        MyBase.New( )
        Me.CellTemplate = New DataGridViewPasswordCell( )

    End Sub

    Public Sub New(PasswordChar As Char)

        MyBase.New( )
        Me.CellTemplate = New DataGridViewPasswordCell(PasswordChar)

    End Sub

    ''' <summary>
    ''' When the provider is omitted, Rijndael (the AES cipher) is used, as by the other constructors.
    ''' </summary>
    Public Sub New(isEncrypted As Boolean, Optional encryptionProvider As CSecurity.SymmectricProviders = CSecurity.SymmectricProviders.Rijndael)

        MyBase.New( )
        m_bEncrypted = isEncrypted
        m_EncryptionAlgorithm = encryptionProvider
        Me.CellTemplate = New DataGridViewPasswordCell(isEncrypted, encryptionProvider)

    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get

            Return MyBase.CellTemplate

        End Get
        Set(value As DataGridViewCell)

            ' A null template passes this check. A value that is not a
            ' DataGridViewPasswordCell throws InvalidCastException.
            If value IsNot Nothing AndAlso Not GetType(DataGridViewPasswordCell).IsAssignableFrom(value.[GetType]( )) Then

                Throw New InvalidCastException("Must be a DataGridViewPasswordCell")

            End If

            MyBase.CellTemplate = value

        End Set
    End Property
End Class
