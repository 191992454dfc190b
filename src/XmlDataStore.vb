' Keeps simple settings as key and value rows in named tables of one XML file, handled through a
' DataSet. GetValue and SetValue load the whole file into _dataSet on first use when the file
' exists. SetValue starts an empty set when it does not, and later reads and writes use that set.
' The typed getters and setters convert through strings, the typed setters defer writing, and Save
' writes the set out.
Imports System.IO
Imports System.Xml

NotInheritable Class XmlDataStore

    ''' <summary>
    ''' Nothing until LoadTable finds the file or the first write creates a set.
    ''' </summary>
    Private _dataSet As DataSet
    Private _fileName As String = String.Empty
    Private _cachedTable As DataTable

    Public Sub New(ByVal fileName As String)
        _fileName = fileName
    End Sub

    Public Sub Save()
        ' Until an earlier write or a successful load, _dataSet is Nothing and there is nothing to
        ' save.
        If _dataSet Is Nothing Then Return
        _dataSet.WriteXml(_fileName)
    End Sub

    Public Sub SetBool(ByVal tableName As String, ByVal key As String, ByVal value As Boolean)
        ' Values are stored as text through CStr and the write is deferred, so Save must be called
        ' for typed settings to reach the file.
        SetValue(tableName, key, CStr(value), True)
    End Sub

    Public Sub SetInt(ByVal tableName As String, ByVal key As String, ByVal value As Integer)
        SetValue(tableName, key, CStr(value), True)
    End Sub

    Public Sub SetValue(ByVal tableName As String, ByVal key As String, ByVal value As String, ByVal deferSave As Boolean)
        ' An empty file name makes every write a no-op; GetValue then returns Nothing, and the
        ' typed getters return their defaults.
        If _fileName.Length = 0 Then
            Return
        End If
        Dim newTable, table As DataTable
        Dim found As Boolean
        ' The first write reads the file's tables, if it has not been read; with no file it starts
        ' an empty set.
        If _dataSet Is Nothing Then LoadTable(tableName)
        ' Still Nothing here means the file did not exist, so a new set is started whose only
        ' table holds just this key.
        If _dataSet Is Nothing Then
            _dataSet = New DataSet
            newTable = CreateTable(tableName, key, value)
            _dataSet.Tables.Add(newTable)
        Else
            table = _dataSet.Tables(tableName)
            If table Is Nothing Then
                table = CreateTable(tableName, key, value)
                _dataSet.Tables.Add(table)
            Else
                ' This is a linear search on the key column. Only the first matching row is
                ' updated, and an unseen key is appended as a new row.
                For index As Integer = 0 To table.Rows.Count - 1
                    If CStr(table.Rows(index)(StringResolver.Resolve(-858185781))) = key Then
                        table.Rows(index)(StringResolver.Resolve(-858185763)) = value
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    AddRow(table, key, value)
                End If
            End If
        End If
        ' With deferSave False, each call rewrites the whole file.
        If Not deferSave Then
            _dataSet.WriteXml(_fileName)
        End If
    End Sub

    Public Function GetInt(ByVal tableName As String, ByVal key As String, ByVal defaultValue As Integer) As Integer
        Dim result As Object = GetValue(tableName, key, CStr(defaultValue))
        If result Is Nothing Then
            Return defaultValue
        End If
        ' GetValue returns the stored text or the default as text; CInt then converts it and
        ' throws for stored text that is not a number.
        Return CInt(result)
    End Function

    Public Function GetBool(ByVal tableName As String, ByVal key As String, ByVal defaultValue As Boolean) As Boolean
        Dim result As Object = GetValue(tableName, key, CStr(defaultValue))
        If result Is Nothing Then
            Return defaultValue
        End If
        ' CBool reads back the "True" or "False" text that SetBool's CStr writes.
        Return CBool(result)
    End Function

    Public Function GetValue(ByVal tableName As String, ByVal key As String, ByVal defaultValue As String) As Object
        If _fileName.Length = 0 Then
            Return Nothing
        End If
        Dim row As DataRow
        Dim table As DataTable
        If _dataSet Is Nothing Then
            If _cachedTable Is Nothing Then
                table = LoadTable(tableName)
                _cachedTable = table
            Else
                table = _cachedTable
            End If
            If table Is Nothing Then
                Return defaultValue
            End If
        Else
            table = _dataSet.Tables(tableName)
        End If
        ' A missing table, a missing key and a DBNull value all yield the default, so callers
        ' cannot tell a stored default from an absent setting.
        If table Is Nothing Then
            Return defaultValue
        End If
        For index As Integer = 0 To table.Rows.Count - 1
            row = table.Rows(index)
            If CStr(row(StringResolver.Resolve(-858186207))) = key Then
                If IsDBNull(row(StringResolver.Resolve(-858186197))) Then
                    Return defaultValue
                End If
                Return row(StringResolver.Resolve(-858186197))
            End If
        Next
        Return defaultValue
    End Function

    Private Function CreateTable(ByVal tableName As String, ByVal key As String, ByVal value As Object) As DataTable
        Dim table As New DataTable(tableName)
        ' Column order matters here because AddRow writes the key at index 0 and the value at
        ' index 1.
        table.Columns.Add(StringResolver.Resolve(-858186207), GetType(String))
        table.Columns.Add(StringResolver.Resolve(-858186197), GetType(String))
        AddRow(table, key, value)
        Return table
    End Function

    Private Sub AddRow(ByRef table As DataTable, ByVal key As String, ByVal value As Object)
        Dim row As DataRow = table.NewRow()
        row(0) = key
        row(1) = value
        table.Rows.Add(row)
    End Sub

    Private Function LoadTable(ByVal tableName As String) As DataTable
        If Not File.Exists(_fileName) Then
            Return Nothing
        End If
        _dataSet = New DataSet
        Dim settings As New XmlReaderSettings()
        ' With DTD processing prohibited and no resolver set, the reader fetches no external
        ' entities or documents while loading.
        settings.DtdProcessing = DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using reader As XmlReader = XmlReader.Create(_fileName, settings)
            _dataSet.ReadXml(reader)
        End Using
        ' Every table in the file is loaded into _dataSet; only the requested one is returned, or
        ' Nothing if the file lacks it.
        Dim table As DataTable = _dataSet.Tables(tableName)
        Return table
    End Function

End Class
