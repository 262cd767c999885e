' Builds SQL clause text and turns query results into entries for list controls. CBuildSQL
' collects WHERE and HAVING conditions under integer keys 1, 2, 3 in the order they are added. Its
' SQL getter joins them with AND and appends them, together with GROUP BY and ORDER BY text, to a
' base statement. CComboList runs a query through a data client or walks a DataTable, and returns
' either a string array of display texts or an ArrayList of CListData value/display pairs,
' optionally headed by a blank entry. CListData shows its display text through ToString.
Option Explicit On

Imports System.Data
Imports System.Text.RegularExpressions
Imports Oracle.ManagedDataAccess.Client
Imports System.Data.SqlClient

#Region " Not Located Yet "

''' <summary>
''' Builds a SQL Where Statement
''' </summary>
''' <remarks>Follow this link for more information.  <seealso href="BuildSql.html">BuildSql</seealso></remarks>
Public Class CBuildSQL

    ''' <summary>
    ''' WHERE conditions keyed 1 to Count in insertion order; SQL and Item look them up by these
    ''' integer keys.
    ''' </summary>
    Private m_hshCol As New Hashtable()
    ''' <summary>
    ''' HAVING conditions, numbered the same way; this table is created on the first AddHaving, so
    ''' it may be Nothing.
    ''' </summary>
    Private m_hshHaving As Hashtable
    Private m_sText As String
    Private m_nValue As Integer
    Private m_sName As String
    Private m_nStrSize As Integer
    Private m_sSQL As String
    Private m_sOrder As String
    Private m_sGroupBy As String

    ''' <summary>
    ''' Copies each hashtable key by key, so adding conditions to the clone leaves the original
    ''' unchanged.
    ''' </summary>
    Public Function Clone() As CBuildSQL
        Dim ret As New CBuildSQL
        Dim o As Object

        If Not m_hshCol Is Nothing Then
            ret.m_hshCol = New Hashtable
            For Each o In m_hshCol.Keys
                ret.m_hshCol.Add(o, m_hshCol.Item(o))
            Next
        End If

        If Not m_hshHaving Is Nothing Then
            ret.m_hshHaving = New Hashtable
            For Each o In m_hshHaving.Keys
                ret.m_hshHaving.Add(o, m_hshHaving.Item(o))
            Next
        End If

        ret.m_sText = m_sText
        ret.m_nValue = m_nValue
        ret.m_sName = m_sName
        ret.m_nStrSize = m_nStrSize
        ret.m_sSQL = m_sSQL
        ret.m_sOrder = m_sOrder
        ret.m_sGroupBy = m_sGroupBy

        Return ret
    End Function
    Public Sub AddItem(ByVal Text As String)
        ' Null or empty text is ignored, so keys stay contiguous: adding "a=1", "" and "b=2" gives
        ' keys 1 and 2.
        If Not String.IsNullOrEmpty(Text) Then
            Dim m_nCount As Integer = m_hshCol.Count + 1
            m_hshCol.Add(m_nCount, Text)
        End If
    End Sub

    Public Sub AddHaving(ByVal Text As String)
        If Not String.IsNullOrEmpty(Text) Then
            If m_hshHaving Is Nothing Then
                m_hshHaving = New Hashtable
            End If
            m_hshHaving.Add(m_hshHaving.Count + 1, Text)
        End If
    End Sub

    Public Sub Clear()
        ' Emptying the tables restarts numbering at 1; the base statement, GroupBy and Order are
        ' kept.
        m_hshCol.Clear()
        If Not IsNothing(m_hshHaving) Then
            m_hshHaving.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Example: with SQL "SELECT * FROM T", items "a=1" and "b=2", and Order "x", the getter
    ''' returns "SELECT * FROM T WHERE ((a=1) AND (b=2)) ORDER BY x". The setter only stores the
    ''' base statement.
    ''' </summary>
    Public Property SQL() As String
        Get
            Dim m_sReturn As String = ""
            Dim i As Integer
            If m_hshCol.Count > 0 Then
                m_sReturn = " WHERE ("
                For i = 1 To m_hshCol.Count
                    If i > 1 Then
                        m_sReturn += " AND "
                    End If
                    m_sReturn += "(" & m_hshCol(i) & ")"
                Next
                m_sReturn += ")"
            End If

            ' In VB string comparison Nothing equals "", so a null or empty GroupBy adds nothing;
            ' the same holds for Order below.
            If m_sGroupBy <> Nothing Then
                m_sReturn += IIf(m_sGroupBy.Length > 0, " GROUP BY " & m_sGroupBy, "")
            End If

            If (Not IsNothing(m_hshHaving)) AndAlso (m_hshHaving.Count > 0) Then
                m_sReturn += " HAVING ("
                For i = 1 To m_hshHaving.Count
                    If i > 1 Then
                        m_sReturn += " AND "
                    End If
                    m_sReturn &= "(" & m_hshHaving(i) & ")"
                Next
                m_sReturn += ")"
            End If

            If m_sOrder <> Nothing Then
                m_sReturn += IIf(m_sOrder.Length > 0, " ORDER BY " & m_sOrder, "")
            End If

            Return m_sSQL + m_sReturn
        End Get
        Set(ByVal Value As String)
            m_sSQL = Value
        End Set
    End Property

    Public Property Order() As String
        Get
            Return m_sOrder
        End Get
        Set(ByVal Value As String)
            m_sOrder = Value
        End Set
    End Property

    Public Property GroupBy() As String
        Get
            Return m_sGroupBy
        End Get
        Set(ByVal Value As String)
            m_sGroupBy = Value
        End Set
    End Property

    Default Public Property Item(ByVal Index As Integer) As String
        Get
            Return CStr(m_hshCol(Index))
        End Get
        Set(ByVal Value As String)
            ' Assigning to an existing key replaces that condition's text.
            m_hshCol(Index) = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_hshCol.Count
        End Get
    End Property

    Public Function InList(ByVal vData As String) As Boolean
        Dim i As Integer
        Dim bRet As Boolean = False
        For i = 0 To m_hshCol.Count
            If m_hshCol(i) = vData Then
                bRet = True
                Exit For
            End If
        Next
        Return bRet
    End Function

End Class

Public Class CComboList
    ''' <summary>
    ''' The client's reader is cast to SqlDataReader, so the client must return one. With _bNull
    ''' True, slot 0 holds _sEText and row n goes to slot n+1; otherwise row n goes to slot n.
    ''' </summary>
    Public Shared Function MakeComboList(ByVal _oDataClient As CDataClient, ByVal _sSql As String, ByVal _sDisplayParm As String, ByVal _bNull As Boolean, Optional ByVal _sEText As String = "") As System.Array

        ' Starts with two slots, 0 and 1, and grows by one whenever the next index passes the
        ' upper bound.
        Dim aData(1) As String
        Dim oReader As SqlDataReader
        Dim nIndex As Integer = 0
        Try
            oReader = CType(_oDataClient.ExecuteReader(_sSql), SqlDataReader)
            If _bNull Then
                aData(0) = _sEText
            End If
            While oReader.Read()
                If _bNull Then
                    If nIndex + 1 > UBound(aData) Then
                        ReDim Preserve aData(nIndex + 1)
                    End If
                    ' Concatenating "" turns a Nothing column name into "".
                    aData(nIndex + 1) = CStr(oReader.Item(_sDisplayParm & ""))
                Else
                    If nIndex > UBound(aData) Then
                        ReDim Preserve aData(nIndex)
                    End If
                    aData(nIndex) = CStr(oReader.Item(_sDisplayParm & ""))
                End If
                nIndex = nIndex + 1
            End While
            oReader.Close()
            Return aData
        Catch exp As Exception
            Throw (exp)
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            oReader = Nothing
        End Try
    End Function

    Public Shared Function MakeComboList(ByVal _dtTable As DataTable, ByVal _sDisplayParm As String, ByVal _bNull As Boolean, Optional ByVal _sEText As String = "") As System.Array

        Dim sData(1) As String

        Try
            If _bNull Then
                sData(0) = _sEText
            End If
            Dim x As Integer
            ' Placement matches the reader overload: with _bNull True and three rows, the rows
            ' land in slots 1 to 3 after the blank in slot 0.
            For x = 0 To _dtTable.Rows.Count - 1
                If _bNull Then
                    If x + 1 > UBound(sData) Then
                        ReDim Preserve sData(x + 1)
                    End If
                    sData(x + 1) = CStr(_dtTable.Rows(x).Item(_sDisplayParm & ""))
                Else
                    If x > UBound(sData) Then
                        ReDim Preserve sData(x)
                    End If
                    sData(x) = CStr(_dtTable.Rows(x).Item(_sDisplayParm & ""))
                End If
            Next
            Return sData
        Catch exp As Exception
            Throw (exp)
        Finally
            _dtTable = Nothing
        End Try
    End Function

    Public Shared Function MakeComboList(ByVal _dtTable As DataTable, ByVal _sValueParm As String, ByVal _sDisplayParm As String, ByVal _bNull As Boolean, Optional ByVal _sEText As String = "") As ArrayList

        Dim o As New ArrayList
        Try
            If _bNull Then
                ' The blank entry uses _sEText as both value and display.
                o.Add(New CListData(_sEText, _sEText))
            End If
            Dim x As Integer
            For x = 0 To _dtTable.Rows.Count - 1
                o.Add(New CListData(CStr(_dtTable.Rows(x).Item(_sValueParm & "")), CStr(_dtTable.Rows(x).Item(_sDisplayParm & ""))))
            Next
            Return o
        Catch exp As Exception
            Throw (exp)
        Finally
            _dtTable = Nothing
        End Try
    End Function

    Public Shared Function MakeComboList(ByVal _Conn As CDataClientBase, ByVal _sSql As String, ByVal _sValueParm As String, ByVal _sDisplayParm As String, ByVal _bNull As Boolean, Optional ByVal _sEText As String = "") As ArrayList
        Dim o As New ArrayList
        Dim oReader As IDataReader
        Dim nIndex As Integer = 0
        Try
            ' Works with any CDataClientBase reader; the reader is closed in Finally after success
            ' or failure.
            oReader = _Conn.ExecuteReader(_sSql)
            If _bNull Then
                ' Here the blank entry's value is the integer 0, converted to the string "0",
                ' whereas the DataTable overload uses _sEText for both value and display.
                o.Add(New CListData(0, _sEText))
            End If
            While oReader.Read()
                o.Add(New CListData(CStr(oReader.Item(_sValueParm & "")), CStr(oReader.Item(_sDisplayParm & ""))))
                nIndex = nIndex + 1
            End While
            oReader.Close()
            Return o
        Catch exp As Exception
            Throw (exp)
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            oReader = Nothing
        End Try
    End Function

End Class
#End Region

''' <summary>
''' Pairs a stored value with the text to show; ToString returns the display text, so list controls
''' that display ToString show it.
''' </summary>
Public Class CListData
    Private m_sValue As String
    Private m_sDisplay As String

    Public Sub New(ByVal _sValue As String, ByVal _sDisplay As String)
        m_sValue = _sValue
        m_sDisplay = _sDisplay
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return m_sValue
        End Get
    End Property

    Public ReadOnly Property Display() As String
        Get
            Return m_sDisplay
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return m_sDisplay
    End Function
End Class
