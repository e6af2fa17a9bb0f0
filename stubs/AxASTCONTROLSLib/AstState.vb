' Stand-in for the host's ActiveX page controls AxASTCONTROLSLib: the design-time state (OcxState)
' of a control, as a page's .resx holds it, in text: "caption" or, for a combo, "caption|table".
' The resources keep the text and build the state through the converter when they are read.
Imports System.ComponentModel
Imports System.Runtime.Serialization

Namespace AxASTCONTROLSLib

    <TypeConverter(GetType(AstState.Converter))>
    Public Class AstState
        Inherits AxHost.State

        Public ReadOnly Caption As String
        ''' <summary>The table a combo lists, "" for the other controls.</summary>
        Public ReadOnly TableName As String = ""

        Public Sub New(ByVal Text As String)
            MyBase.New(New SerializationInfo(GetType(AstState), New FormatterConverter), Nothing)
            Dim Parts() As String = Text.Split("|"c)
            Caption = Parts(0)
            If Parts.Length > 1 Then TableName = Parts(1)
        End Sub

        Public Class Converter
            Inherits TypeConverter

            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object) As Object
                Return New AstState(CStr(value))
            End Function
        End Class
    End Class
End Namespace
