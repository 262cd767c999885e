''' <summary>
''' The ADO connect mode written into an OLE DB connection string as Mode=n.
''' </summary>
Public Enum ConnectionMode
    adModeUnknown = 0
End Enum
