' Stand-in for the host's ODBC table library DSCODBCCOMLib: OdbcTable reads the tables of the
' "AstorRules" data source from plain text files instead of an ODBC database, one file a table,
' <folder>/<table>.txt: cells separated by tabs, blank lines and "#" lines skipped, the first line
' the header, then a row a line with its key in column 0. The folder is the environment variable
' AstorRulesFolder when it is set, else "AstorRules" beside the program.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace DSCODBCCOMLib

    ''' <summary>
    ''' One table of the AstorRules data source, with a current row and search criteria. A cell
    ''' that reads as a number is a Double, a whole-number key an Integer, any other cell its
    ''' trimmed text. Numbers compare as numbers, other cells as text.
    ''' </summary>
    Public Class OdbcTable

        Private Const E_FAIL As Integer = &H80004005

        Private m_Name As String
        Private m_Rows As List(Of Object())
        Private m_CurrentRow As Integer = -1
        Private ReadOnly m_Criteria As New Dictionary(Of Integer, Object)

        ''' <summary>Reads the table "AstorRules.&lt;table&gt;"; clears the criteria and the current row.</summary>
        Public Sub SetCurrent(ByVal TableName As String)
            m_Name = TableName.Trim()
            If m_Name.StartsWith("AstorRules.", StringComparison.OrdinalIgnoreCase) Then m_Name = m_Name.Substring("AstorRules.".Length)
            m_Rows = New List(Of Object())
            m_CurrentRow = -1
            m_Criteria.Clear()
            Dim Folder As String = Environment.GetEnvironmentVariable("AstorRulesFolder")
            If String.IsNullOrWhiteSpace(Folder) Then Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AstorRules")
            Dim FileName As String = Path.Combine(Folder.Trim(), m_Name & ".txt")
            If Not File.Exists(FileName) Then
                Throw New COMException("OdbcTable: no table " & TableName & " (" & FileName & ").", E_FAIL)
            End If
            Dim Header As Boolean = True
            For Each Line As String In File.ReadAllLines(FileName)
                If Line.Trim() = "" OrElse Left(Line.Trim(), 1) = "#" Then Continue For
                If Not Header Then m_Rows.Add(Line.Split(ControlChars.Tab).Select(Function(Cell, Column) ParseCell(Cell.Trim(), Column = 0)).ToArray())
                Header = False
            Next
        End Sub

        ''' <summary>Makes the row with this key current; a key not in the table, such as -1, leaves none.</summary>
        Public Sub SetCurrentKey(ByVal Key As Object)
            m_CurrentRow = m_Rows.FindIndex(Function(Row) CellEquals(Row, 0, Key))
        End Sub

        ''' <summary>The current row's key, -1 when there is none.</summary>
        Public Function GetCurrentKey() As Object
            Return If(m_CurrentRow < 0, -1, m_Rows(m_CurrentRow)(0))
        End Function

        ''' <summary>
        ''' Adds "column Column equals Value" to the criteria. A criterion on a column that has one
        ''' replaces it: the apex tie searches again that way with a new section.
        ''' </summary>
        Public Sub AddSearchCriteria(ByVal Column As Integer, ByVal Value As Object)
            m_Criteria(Column) = Value
        End Sub

        ''' <summary>Makes the first row that meets every criterion current and returns its key, -1 when none does.</summary>
        Public Function Search() As Object
            m_CurrentRow = m_Rows.FindIndex(Function(Row) m_Criteria.All(Function(Criterion) CellEquals(Row, Criterion.Key, Criterion.Value)))
            Return GetCurrentKey()
        End Function

        ''' <summary>The current row's cell in column Column.</summary>
        Public Function GetAt(ByVal Column As Integer) As Object
            If m_CurrentRow < 0 OrElse Column < 0 OrElse Column >= m_Rows(m_CurrentRow).Length Then
                Throw New COMException("OdbcTable: table " & m_Name & " has no current row or no column " & Column & ".", E_FAIL)
            End If
            Return m_Rows(m_CurrentRow)(Column)
        End Function

        ''' <summary>Every row of the table, for the combo lists and the strings.</summary>
        Public Function Rows() As IList(Of Object())
            Return m_Rows
        End Function

        Private Shared Function ParseCell(ByVal Text As String, ByVal IsKey As Boolean) As Object
            Dim Number As Double
            If Not TryGetNumber(Text, Number) Then Return Text
            If IsKey AndAlso Number = Math.Floor(Number) AndAlso Number >= Integer.MinValue AndAlso Number <= Integer.MaxValue Then Return CInt(Number)
            Return Number
        End Function

        ''' <summary>Equal as numbers when both are numbers, else as text; Nothing matches an empty cell.</summary>
        Private Shared Function CellEquals(ByVal Row As Object(), ByVal Column As Integer, ByVal Value As Object) As Boolean
            If Column >= Row.Length Then Return False
            Dim CellNumber, ValueNumber As Double
            If TryGetNumber(Row(Column), CellNumber) AndAlso TryGetNumber(Value, ValueNumber) Then Return CellNumber = ValueNumber
            Return TypeOf Row(Column) Is String AndAlso CStr(Row(Column)) = Convert.ToString(Value, CultureInfo.InvariantCulture).Trim()
        End Function

        ''' <summary>A number, or a text with a digit that reads as one in the invariant culture.</summary>
        Private Shared Function TryGetNumber(ByVal Value As Object, ByRef Number As Double) As Boolean
            Select Case Type.GetTypeCode(Value?.GetType())
                Case TypeCode.String
                    Return CStr(Value).Any(AddressOf Char.IsDigit) AndAlso Double.TryParse(CStr(Value), NumberStyles.Float, CultureInfo.InvariantCulture, Number)
                Case TypeCode.SByte To TypeCode.Decimal
                    Number = Convert.ToDouble(Value, CultureInfo.InvariantCulture)
                    Return True
            End Select
            Return False
        End Function

    End Class

    ''' <summary>The creatable COM class of OdbcTable (the code uses both names).</summary>
    Public Class OdbcTableClass
        Inherits OdbcTable
    End Class

End Namespace
