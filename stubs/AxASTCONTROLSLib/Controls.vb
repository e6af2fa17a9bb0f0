' Stand-in for the host's page controls AxASTCONTROLSLib (placeholder shapes).
Imports System.ComponentModel

Namespace AxASTCONTROLSLib

    Public Class AxAstControlBase
        Inherits UserControl
        Implements ISupportInitialize

        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class AxAstComboTableControl
        Inherits AxAstControlBase
        Public Property tableName As String = ""
        Public Property stringKey As String = ""
        Public Event SelChange As EventHandler
    End Class

    Public Class AxAstUnitControl
        Inherits AxAstControlBase
        Public Property DoubleValue As Double
        Public Event ValueChanged As EventHandler
    End Class

    Public Class AxAstCheckBoxControl
        Inherits AxAstControlBase
        Public Property Value As Boolean
        Public Event ClickEvent As EventHandler
    End Class

    Public Class AxAstControls
        Inherits AxAstControlBase
        Public Property Key As Integer
    End Class
End Namespace
