' Stand-in for the third-party Infragistics WinForms controls, which can't be had here: the
' text editor is a WinForms TextBox that also raises ValueChanged.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraTextEditor
        Inherits TextBox
        Implements ISupportInitialize

        Private _appearance As New Appearance

        Public Event ValueChanged As EventHandler

        ''' <summary>
        ''' The fore colour is applied to the text box.
        ''' </summary>
        Public Property Appearance As Appearance
            Get
                Return _appearance
            End Get
            Set(ByVal value As Appearance)
                _appearance = value
                If Not value.ForeColor.IsEmpty Then ForeColor = value.ForeColor
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
