' Stand-in for the host's ActiveX page controls AxASTCONTROLSLib: plain WinForms controls with the
' members the pages call. Each shows the caption its OcxState carries; a combo lists the table its
' OcxState names. An event is raised when the user changes a value, never when code sets it.
Imports System.ComponentModel
Imports DSCODBCCOMLib

Namespace AxASTCONTROLSLib

    ''' <summary>What the controls share: a caption, the design-time state, the designer's calls.</summary>
    Public Class AxAstControl
        Inherits UserControl
        Implements ISupportInitialize

        Protected ReadOnly Caption As New Label With {.Dock = DockStyle.Left, .Width = 150, .TextAlign = ContentAlignment.MiddleLeft}
        ''' <summary>True while code sets the value, so that no user event is raised.</summary>
        Protected Setting As Boolean

        ''' <summary>Shows Editor beside the caption.</summary>
        Protected Sub Add(ByVal Editor As Control)
            Editor.Dock = DockStyle.Fill
            Controls.Add(Editor)
            Controls.Add(Caption)
        End Sub

        Public WriteOnly Property OcxState As AxHost.State
            Set(ByVal Value As AxHost.State)
                If TypeOf Value Is AstState Then ApplyState(DirectCast(Value, AstState))
            End Set
        End Property

        Protected Overridable Sub ApplyState(ByVal State As AstState)
            Caption.Text = State.Caption
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A caption and a number box; leaving the box after typing a new number commits it.</summary>
    Public Class AxAstUnitControl
        Inherits AxAstControl

        Private WithEvents Box As New TextBox
        Private m_Value As Double
        Public Event ValueChanged As EventHandler

        Public Sub New()
            Add(Box)
            DoubleValue = 0
        End Sub

        Public Property DoubleValue As Double
            Get
                Return m_Value
            End Get
            Set(ByVal Value As Double)
                m_Value = Value
                Box.Text = CStr(Value)
            End Set
        End Property

        ''' <summary>A number typed over the shown one is taken; anything else puts the shown one back.</summary>
        Private Sub Box_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles Box.Validated
            If Box.Text <> CStr(m_Value) AndAlso IsNumeric(Box.Text) Then
                m_Value = CDbl(Box.Text)
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
            Box.Text = CStr(m_Value)
        End Sub
    End Class

    ''' <summary>A caption and a drop-down list of the rows of a table: key in column 0, text in 1.</summary>
    Public Class AxAstComboTableControl
        Inherits AxAstControl

        Private WithEvents List As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly Keys As New List(Of String)
        Private m_Table As String = ""
        Public Event SelChange As EventHandler

        Public Sub New()
            Add(List)
        End Sub

        Protected Overrides Sub ApplyState(ByVal State As AstState)
            MyBase.ApplyState(State)
            tableName = State.TableName
        End Sub

        Public Property tableName As String
            Get
                Return m_Table
            End Get
            Set(ByVal Value As String)
                Dim Table As New OdbcTable
                Table.SetCurrent(Value)
                m_Table = Value
                Setting = True
                List.Items.Clear()
                Keys.Clear()
                For Each Row As Object() In Table.Rows
                    Keys.Add(CStr(Row(0)))
                    List.Items.Add(Row(1))
                Next
                Setting = False
            End Set
        End Property

        ''' <summary>The key of the selected row, "" when none is.</summary>
        Public Property stringKey As String
            Get
                Return If(List.SelectedIndex < 0, "", Keys(List.SelectedIndex))
            End Get
            Set(ByVal Value As String)
                Setting = True
                List.SelectedIndex = Keys.IndexOf(Value)
                Setting = False
            End Set
        End Property

        Private Sub List_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles List.SelectedIndexChanged
            If Not Setting Then RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A caption and a check box.</summary>
    Public Class AxAstCheckBoxControl
        Inherits AxAstControl

        Private WithEvents Box As New CheckBox
        Public Event ClickEvent As EventHandler

        Public Sub New()
            Add(Box)
        End Sub

        Public Property Value As Boolean
            Get
                Return Box.Checked
            End Get
            Set(ByVal Checked As Boolean)
                Setting = True
                Box.Checked = Checked
                Setting = False
            End Set
        End Property

        Private Sub Box_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Box.CheckedChanged
            If Not Setting Then RaiseEvent ClickEvent(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' The host's picture of id Key: the bitmap this library embeds as "&lt;Key&gt;.bmp", blank when
    ''' it has none. Its caption is kept, not shown.
    ''' </summary>
    Public Class AxAstControls
        Inherits AxAstControl

        Private ReadOnly Picture As New PictureBox With {.Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}

        Public Sub New()
            Controls.Add(Picture)
        End Sub

        Public WriteOnly Property Key As Integer
            Set(ByVal Value As Integer)
                Dim Bitmap As IO.Stream = GetType(AxAstControls).Assembly.GetManifestResourceStream(Value & ".bmp")
                Picture.Image = If(Bitmap Is Nothing, Nothing, Image.FromStream(Bitmap))
            End Set
        End Property
    End Class
End Namespace
