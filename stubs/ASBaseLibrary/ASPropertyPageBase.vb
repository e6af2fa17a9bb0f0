' Stand-in for the rule framework ASBaseLibrary: the base of a rule's property pages. A page is a
' form that the host shows inside its property sheet; it shows and edits the values of the rule
' it is given.
Namespace ASBaseLibrary

    Public Class ASPropertyPageBase
        Inherits Form

        Protected m_CurrentRule As ASRuleBase
        ''' <summary>Marks a control whose entry was refused.</summary>
        Protected InvalidInputIndicator As New ErrorProvider

        Public Overridable Property CurrentRule As ASRuleBase
            Get
                Return m_CurrentRule
            End Get
            Set(ByVal Value As ASRuleBase)
                m_CurrentRule = Value
            End Set
        End Property

        ''' <summary>Shows the rule's current values; called after each run of the rule.</summary>
        Public Overridable Sub UpdateDisplay()
        End Sub

        ''' <summary>Sets the captions and pictures that come from the string database.</summary>
        Public Overridable Sub SetControlResourceStrings()
        End Sub

        ''' <summary>
        ''' The framework scales hosted controls to the screen's resolution. The page controls here
        ''' are WinForms controls that scale with the form, so the captions and pictures are all
        ''' that is left to set.
        ''' </summary>
        Protected Sub ScaleAxHostControls()
            SetControlResourceStrings()
        End Sub
    End Class
End Namespace
