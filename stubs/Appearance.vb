' Stand-in for the third-party Infragistics WinForms controls, which can't be had here: the
' appearance and the three-state flag that the Designer files set.
Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    ''' <summary>
    ''' Colours for a control or a part of a grid. Empty colours leave the control's own.
    ''' </summary>
    Public Class Appearance
        Public Property BackColor As Color
        Public Property BackColorDisabled As Color
        Public Property BorderColor As Color
        Public Property ForeColor As Color
        Public Property ForeColorDisabled As Color
    End Class

End Namespace
