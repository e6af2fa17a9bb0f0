' Stand-in for the host's ODBC table COM library (DSCODBCCOMLib): OdbcTable reads the tables of the
' "AstorRules" data source from plain text files instead of an ODBC database.
'
' File format (one file per table, <folder>/<TableName>.txt):
'   * UTF-8 text, cells separated by a Tab character;
'   * blank lines and lines whose first non-blank character is "#" are skipped;
'   * the first remaining line is the header (column names, for readers only; it is not data);
'   * every following line is a row; column 0 is the key, data columns are numbered from 1.
'
' Folder: the environment variable AstorRulesFolder when it is set and not empty, otherwise the
' folder "AstorRules" beside the running program (AppDomain.CurrentDomain.BaseDirectory). It is
' looked up on every SetCurrent, so a process may change the variable while it runs.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace DSCODBCCOMLib

    ''' <summary>
    ''' One table of the AstorRules data source, with a current row and a set of search criteria.
    ''' </summary>
    ''' <remarks>
    ''' Values. A cell whose text parses as a number with the invariant culture (and contains a
    ''' digit) is returned as Double; a key (column 0) that is a whole number fitting an Integer is
    ''' returned as Integer, so that callers can write <c>GetCurrentKey + 1</c>. Any other cell is
    ''' returned as its text (String), trimmed of surrounding blanks; an empty cell is "".
    '''
    ''' Comparisons (keys and criteria). Two values are equal numerically when both are numeric (a
    ''' number, or a text that parses as a number); otherwise they must be exactly equal as text
    ''' (ordinal, case-sensitive). A criterion value of Nothing or DBNull matches only empty cells.
    '''
    ''' When criteria are cleared. SetCurrent clears the criteria and the current row; nothing
    ''' else clears the criteria. Search and SetCurrentKey keep them. AddSearchCriteria on a column
    ''' that already has a criterion replaces that column's value instead of adding a second
    ''' equality on the same column (two equalities on one column could only both hold for the same
    ''' value, so a second call is taken to mean "search again with this value"). This makes every
    ''' caller work:
    ''' * every table is searched right after SetCurrent, or on a New table (Common.vb member
    '''   validation, the Stds, SpanStd and eaves-beam searches, GetSectionName/GetTypeNameText,
    '''   which make a new table for each lookup);
    ''' * ApexTieLanriLor.ValidateSinglePurlin calls SetCurrent (then SetCurrentKey(-1)) before
    '''   each new set of criteria, so each purlin is searched on its own criteria;
    ''' * ApexTieLanriLor.ReadValuesFromSPTTable adds AddSearchCriteria(2, purlin 1 section) to the
    '''   table still holding purlin 2's criteria (2 = section, 3 = maker, 11 = 1). With replacement
    '''   this is the same search for purlin 1, which is what the code means; if criteria
    '''   accumulated, it would find nothing whenever the two purlins' sections differ, and if
    '''   SetCurrentKey cleared them, the search would ignore the maker and the purlin flag.
    ''' SetCurrentKey(-1), or any key that is not in the table, leaves no current row.
    ''' </remarks>
    Public Class OdbcTable

        ''' <summary>Prefix of every table name the rules pass to SetCurrent.</summary>
        Public Const DataSourcePrefix As String = "AstorRules."

        ''' <summary>Environment variable naming the folder of the table files.</summary>
        Public Const FolderVariable As String = "AstorRulesFolder"

        Private Const E_FAIL As Integer = &H80004005

        Private m_Table As TableData
        Private m_CurrentRow As Integer = -1
        ' Criteria in the order they were added: column and value.
        Private ReadOnly m_Criteria As New List(Of KeyValuePair(Of Integer, Object))

        ''' <summary>
        ''' Selects a table: "AstorRules.&lt;table&gt;" loads &lt;folder&gt;/&lt;table&gt;.txt (a name
        ''' without the prefix is taken as it is). Clears the search criteria and the current row.
        ''' </summary>
        Public Sub SetCurrent(ByVal TableName As String)
            m_Table = Nothing
            m_CurrentRow = -1
            m_Criteria.Clear()

            If TableName Is Nothing OrElse TableName.Trim().Length = 0 Then
                Throw New COMException("OdbcTable.SetCurrent: no table name given.", E_FAIL)
            End If
            Dim name As String = TableName.Trim()
            If name.StartsWith(DataSourcePrefix, StringComparison.OrdinalIgnoreCase) Then
                name = name.Substring(DataSourcePrefix.Length)
            End If
            If name.Length = 0 OrElse name.IndexOfAny(New Char() {"/"c, "\"c, ":"c}) >= 0 OrElse name.StartsWith(".", StringComparison.Ordinal) Then
                Throw New COMException("OdbcTable.SetCurrent: invalid table name '" & TableName & "'.", E_FAIL)
            End If

            m_Table = TableData.Load(Path.Combine(DataFolder(), name & ".txt"), name)
        End Sub

        ''' <summary>
        ''' Makes the row whose key (column 0) equals Key the current row. -1, Nothing or a key that
        ''' is not in the table leaves no current row. The criteria are kept.
        ''' </summary>
        Public Sub SetCurrentKey(ByVal Key As Object)
            Dim table As TableData = RequireTable("SetCurrentKey")
            m_CurrentRow = -1
            If Key Is Nothing OrElse TypeOf Key Is DBNull Then
                Return
            End If
            For i As Integer = 0 To table.Rows.Count - 1
                If ValuesEqual(table.Rows(i), 0, Key) Then
                    m_CurrentRow = i
                    Return
                End If
            Next
        End Sub

        ''' <summary>
        ''' The current row's key (Integer for whole-number keys, Double for other numbers,
        ''' String otherwise), or -1 when there is no current row.
        ''' </summary>
        Public Function GetCurrentKey() As Object
            RequireTable("GetCurrentKey")
            If m_CurrentRow < 0 Then
                Return -1
            End If
            Return m_Table.Rows(m_CurrentRow).Values(0)
        End Function

        ''' <summary>
        ''' Adds the criterion "column Column equals Value" (column 0 is the key). All criteria must
        ''' hold together. A criterion on a column that already has one replaces it (see the class
        ''' remarks).
        ''' </summary>
        Public Sub AddSearchCriteria(ByVal Column As Integer, ByVal Value As Object)
            RequireTable("AddSearchCriteria")
            If Column < 0 Then
                Throw New COMException("OdbcTable.AddSearchCriteria: column " & Column.ToString(CultureInfo.InvariantCulture) & " is not valid (table " & m_Table.Name & ").", E_FAIL)
            End If
            For i As Integer = 0 To m_Criteria.Count - 1
                If m_Criteria(i).Key = Column Then
                    m_Criteria(i) = New KeyValuePair(Of Integer, Object)(Column, Value)
                    Return
                End If
            Next
            m_Criteria.Add(New KeyValuePair(Of Integer, Object)(Column, Value))
        End Sub

        ''' <summary>
        ''' Finds the first row, in file order, that meets every criterion, makes it the current row
        ''' and returns its key. Returns -1 (and leaves no current row) when no row matches. The
        ''' criteria are kept.
        ''' </summary>
        Public Function Search() As Object
            Dim table As TableData = RequireTable("Search")
            m_CurrentRow = -1
            For i As Integer = 0 To table.Rows.Count - 1
                Dim row As RowData = table.Rows(i)
                Dim matches As Boolean = True
                For Each criterion As KeyValuePair(Of Integer, Object) In m_Criteria
                    If Not ValuesEqual(row, criterion.Key, criterion.Value) Then
                        matches = False
                        Exit For
                    End If
                Next
                If matches Then
                    m_CurrentRow = i
                    Return row.Values(0)
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The current row's cell in column Column (0 is the key): Double for numbers (Integer for
        ''' whole-number keys), String otherwise. Throws a COMException when there is no current row
        ''' or the row has no such column.
        ''' </summary>
        Public Function GetAt(ByVal Column As Integer) As Object
            Dim table As TableData = RequireTable("GetAt")
            If m_CurrentRow < 0 Then
                Throw New COMException("OdbcTable.GetAt(" & Column.ToString(CultureInfo.InvariantCulture) & "): table " & table.Name & " has no current row (" & DescribeCriteria() & ").", E_FAIL)
            End If
            Dim row As RowData = table.Rows(m_CurrentRow)
            If Column < 0 OrElse Column >= row.Values.Length Then
                Throw New COMException("OdbcTable.GetAt(" & Column.ToString(CultureInfo.InvariantCulture) & "): row '" & row.Texts(0) & "' of table " & table.Name & " has columns 0 to " & (row.Values.Length - 1).ToString(CultureInfo.InvariantCulture) & ".", E_FAIL)
            End If
            Return row.Values(Column)
        End Function

        ''' <summary>
        ''' Every row of the current table, in file order, header excluded. Each row is a new array
        ''' of its cells, column 0 being the key, with the same values GetAt returns (Double or
        ''' Integer for numbers, String otherwise). Meant for the other stand-ins (combo lists,
        ''' string lookup); it does not change the current row or the criteria.
        ''' </summary>
        Public Function Rows() As IList(Of Object())
            Dim table As TableData = RequireTable("Rows")
            Dim result As New List(Of Object())(table.Rows.Count)
            For Each row As RowData In table.Rows
                result.Add(DirectCast(row.Values.Clone(), Object()))
            Next
            Return New ReadOnlyCollection(Of Object())(result)
        End Function

        ' ------------------------------------------------------------------------------------
        ' Helpers
        ' ------------------------------------------------------------------------------------

        ''' <summary>The folder of the table files (see the file header).</summary>
        Private Shared Function DataFolder() As String
            Dim folder As String = Environment.GetEnvironmentVariable(FolderVariable)
            If String.IsNullOrEmpty(folder) OrElse folder.Trim().Length = 0 Then
                folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AstorRules")
            End If
            Return folder.Trim()
        End Function

        Private Function RequireTable(ByVal member As String) As TableData
            If m_Table Is Nothing Then
                Throw New COMException("OdbcTable." & member & ": no table selected (call SetCurrent first).", E_FAIL)
            End If
            Return m_Table
        End Function

        Private Function DescribeCriteria() As String
            If m_Criteria.Count = 0 Then
                Return "no criteria"
            End If
            Dim text As New StringBuilder("criteria")
            For Each criterion As KeyValuePair(Of Integer, Object) In m_Criteria
                text.Append(" [").Append(criterion.Key.ToString(CultureInfo.InvariantCulture)).Append("]=")
                text.Append(If(criterion.Value Is Nothing, "Nothing", Convert.ToString(criterion.Value, CultureInfo.InvariantCulture)))
            Next
            Return text.ToString()
        End Function

        ''' <summary>True when the row's cell in the column equals the value (see the class remarks).</summary>
        Private Shared Function ValuesEqual(ByVal row As RowData, ByVal column As Integer, ByVal value As Object) As Boolean
            If column >= row.Values.Length Then
                Return False
            End If
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return row.Texts(column).Length = 0
            End If
            Dim cellNumber As Double
            Dim valueNumber As Double
            If TryGetNumber(row.Values(column), cellNumber) AndAlso TryGetNumber(value, valueNumber) Then
                Return cellNumber = valueNumber
            End If
            Dim valueText As String = Convert.ToString(value, CultureInfo.InvariantCulture)
            Return String.Equals(row.Texts(column), If(valueText, String.Empty).Trim(), StringComparison.Ordinal)
        End Function

        ''' <summary>A numeric value, or a text that parses as a number with the invariant culture.</summary>
        Private Shared Function TryGetNumber(ByVal value As Object, ByRef number As Double) As Boolean
            Select Case Type.GetTypeCode(value.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    number = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                    Return True
                Case TypeCode.String
                    Return TryParseNumber(DirectCast(value, String), number)
                Case Else
                    Return False
            End Select
        End Function

        Friend Shared Function TryParseNumber(ByVal text As String, ByRef number As Double) As Boolean
            If text Is Nothing Then
                Return False
            End If
            Dim trimmed As String = text.Trim()
            Dim hasDigit As Boolean = False
            For Each c As Char In trimmed
                If c >= "0"c AndAlso c <= "9"c Then
                    hasDigit = True
                    Exit For
                End If
            Next
            If Not hasDigit Then
                Return False
            End If
            Return Double.TryParse(trimmed, NumberStyles.Float, CultureInfo.InvariantCulture, number)
        End Function

        ' ------------------------------------------------------------------------------------
        ' Loaded tables, cached per file path (reloaded when the file's time or size changes)
        ' ------------------------------------------------------------------------------------

        Private NotInheritable Class RowData
            ''' <summary>Cell texts, trimmed.</summary>
            Public ReadOnly Texts As String()
            ''' <summary>Cell values as GetAt returns them.</summary>
            Public ReadOnly Values As Object()

            Public Sub New(ByVal cells As String())
                Texts = New String(cells.Length - 1) {}
                Values = New Object(cells.Length - 1) {}
                For i As Integer = 0 To cells.Length - 1
                    Dim text As String = cells(i).Trim()
                    Texts(i) = text
                    Values(i) = ParseCell(text, i = 0)
                Next
            End Sub

            Private Shared Function ParseCell(ByVal text As String, ByVal isKey As Boolean) As Object
                Dim number As Double
                If Not TryParseNumber(text, number) Then
                    Return text
                End If
                If isKey AndAlso number = Math.Floor(number) AndAlso number >= Integer.MinValue AndAlso number <= Integer.MaxValue Then
                    Return CInt(number)
                End If
                Return number
            End Function
        End Class

        Private NotInheritable Class TableData
            Public ReadOnly Name As String
            Public ReadOnly Rows As List(Of RowData)
            Private ReadOnly m_WriteTime As DateTime
            Private ReadOnly m_Length As Long

            Private Shared ReadOnly s_Cache As New Dictionary(Of String, TableData)(StringComparer.Ordinal)
            Private Shared ReadOnly s_Lock As New Object()

            Private Sub New(ByVal tableName As String, ByVal fullPath As String, ByVal info As FileInfo)
                Name = tableName
                m_WriteTime = info.LastWriteTimeUtc
                m_Length = info.Length
                Rows = New List(Of RowData)()

                Dim lines As String() = File.ReadAllLines(fullPath, New UTF8Encoding(False))
                Dim headerRead As Boolean = False
                For Each rawLine As String In lines
                    Dim line As String = rawLine.TrimEnd(ChrW(13), ChrW(10))
                    Dim content As String = line.Trim()
                    If content.Length = 0 OrElse content.StartsWith("#", StringComparison.Ordinal) Then
                        Continue For
                    End If
                    ' The first line left is the header, for readers only.
                    If headerRead Then
                        Rows.Add(New RowData(line.Split(ChrW(9))))
                    End If
                    headerRead = True
                Next
            End Sub

            Public Shared Function Load(ByVal fullPath As String, ByVal tableName As String) As TableData
                Dim info As New FileInfo(Path.GetFullPath(fullPath))
                If Not info.Exists Then
                    Throw New COMException("OdbcTable.SetCurrent: table AstorRules." & tableName & " not found (no file " & info.FullName & "; set " & FolderVariable & " to the folder of the table files).", E_FAIL)
                End If
                SyncLock s_Lock
                    Dim cached As TableData = Nothing
                    If s_Cache.TryGetValue(info.FullName, cached) AndAlso cached.m_WriteTime = info.LastWriteTimeUtc AndAlso cached.m_Length = info.Length Then
                        Return cached
                    End If
                    Dim loaded As New TableData(tableName, info.FullName, info)
                    s_Cache(info.FullName) = loaded
                    Return loaded
                End SyncLock
            End Function
        End Class

    End Class

    ''' <summary>The creatable COM class of OdbcTable (the code uses both names).</summary>
    Public Class OdbcTableClass
        Inherits OdbcTable
    End Class

End Namespace
