''' <summary>
''' Declares the members an application object exposes: a data client, current user, replica and P2P
''' flags, site and version settings, and a database type with an Access path or SQL server and
''' database names.
''' </summary>
Public Interface IApplication
	ReadOnly Property DataClient() As fenvibex.DataTools.CDataClientBase
	ReadOnly Property User() As cDatabaseUser
	ReadOnly Property AnonPersonID() As Integer
	ReadOnly Property IsReplica() As Boolean
	ReadOnly Property State() As Integer
	ReadOnly Property DisplayVersion() As String
	ReadOnly Property CustomGarvadorClient() As Boolean
	Property SiteID() As Integer
	Property FileServerVersion() As Decimal
	Property UserLevel() As Integer
	ReadOnly Property IsP2P() As Boolean

	Property ServerType() As DatabaseType
	Property AccessPath() As String
	Property SQLServer() As String
	Property SQLDb() As String
End Interface

''' <summary>
''' UNKNOWN is 0, which is the default value of an unset DatabaseType.
''' </summary>
Public Enum DatabaseType
	UNKNOWN = 0
	''' <summary>
	''' Explicit values keep each member's integer form fixed even if members are reordered.
	''' </summary>
	SQL = 1
	Access = 2
End Enum
