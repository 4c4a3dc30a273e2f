' Stand-in for the commercial Infragistics Windows Forms controls, which no registry serves:
' each control is the plain Windows Forms control, with only the members that the Update Manager uses.
Namespace Infragistics.Win
    Public Class Appearance
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property TextHAlignAsString As String = ""

        ''' <summary>
        ''' Colors and alignment are copied onto the control once, when the Appearance is assigned,
        ''' so later changes to that Appearance object never reach the control in this stub, unlike
        ''' Infragistics, where controls follow their Appearance object.
        ''' </summary>
        Friend Sub ApplyTo(target As Control)
            If Not BackColor.IsEmpty Then target.BackColor = BackColor
            If Not ForeColor.IsEmpty Then target.ForeColor = ForeColor
            If TextHAlignAsString <> "" AndAlso TypeOf target Is Label Then
                CType(target, Label).TextAlign = [Enum].Parse(GetType(ContentAlignment), "Top" & TextHAlignAsString)
            End If
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.Misc
    Public Class UltraLabel
        Inherits Label

        Public WriteOnly Property Appearance As Appearance
            Set(value As Appearance)
                value.ApplyTo(Me)
            End Set
        End Property
    End Class

    Public Class UltraButton
        Inherits Button

        Public WriteOnly Property Appearance As Appearance
            Set(value As Appearance)
                value.ApplyTo(Me)
            End Set
        End Property
    End Class

    Public Class UltraGroupBox
        Inherits GroupBox
        Implements ISupportInitialize

        Public WriteOnly Property Appearance As Appearance
            Set(value As Appearance)
                value.ApplyTo(Me)
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinEditors
    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class UltraCheckEditor
        Inherits CheckBox
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
