' Filters keystrokes typed into a text-editing control according to mode flags set by the caller.
' The KeyPress handler passes every key when DoNotValidate is set and rejects a fixed set of
' character codes in all modes. It then applies the IsNumeric, IsInteger and IsBoolean checks in
' that order. The flags are independent, so their checks combine, and each may set e.Handled to
' discard the key.
Option Explicit On
Option Strict On
Imports System
Imports Infragistics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports System.Windows.Forms

Public Class TextBoxWithValidation

    Private _isnumeric As Boolean
    Private _isinteger As Boolean
    Private _isboolean As Boolean
    Private _donotvalidate As Boolean
    Private _booleanvalue As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Only the boolean toggle in KeyPress writes this; setting it does not change Text.
    ''' </summary>
    Property BooleanValue() As Boolean
        Get
            Return _booleanvalue
        End Get
        Set(ByVal Value As Boolean)
            _booleanvalue = Value
        End Set
    End Property
    Property DoNotValidate() As Boolean
        Get
            Return _donotvalidate
        End Get
        Set(ByVal Value As Boolean)
            _donotvalidate = Value
        End Set
    End Property
    Property IsNumeric() As Boolean
        Get
            Return _isnumeric
        End Get
        Set(ByVal Value As Boolean)
            _isnumeric = Value
        End Set
    End Property
    Property IsInteger() As Boolean
        Get
            Return _isinteger
        End Get
        Set(ByVal Value As Boolean)
            _isinteger = Value
        End Set
    End Property
    Property IsBoolean() As Boolean
        Get
            Return _isboolean
        End Get
        Set(ByVal Value As Boolean)
            _isboolean = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting e.Handled to True discards the character before it reaches Text; later blocks can
    ''' override earlier ones unless an Exit Sub ends the handler.
    ''' </summary>
    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        Try

            If DoNotValidate = True Then
                Exit Sub
            End If

            If Asc(e.KeyChar) = 8 Then
                Exit Sub
            End If
            Select Case Asc(e.KeyChar)
                ' Codes in this list are refused whatever flags are set; with no mode flag set,
                ' any other code is accepted.
                Case 26, 33 To 35, 37 To 39, 42 To 44, 47, 60 To 63, 91 To 94, 123 To 126
                    e.Handled = True
                Case Else
                    If IsNumeric = True Then
                        If Char.IsDigit(e.KeyChar) = True Then
                            e.Handled = False
                        Else
                            If e.KeyChar.ToString = "." Or e.KeyChar.ToString = "-" Then
                                ' InStr returns 0 when the string is absent, so a second point is
                                ' refused: with Text "1.5" a typed "." is discarded.
                                If (InStr(Me.Text, ".", CompareMethod.Text)) > 0 And e.KeyChar.ToString = "." Then e.Handled = True
                                If (InStr(Me.Text, "-", CompareMethod.Text)) > 0 And e.KeyChar.ToString = "-" Then e.Handled = True
                                ' A minus is accepted only with the caret at position 0: Text "25"
                                ' becomes "-25", while the caret at 2 discards it.
                                If e.KeyChar.ToString = "-" And Me.SelectionStart <> 0 Then e.Handled = True
                            Else
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                    End If
                    ' With IsNumeric also set this still runs, so a "." allowed above is discarded
                    ' here.
                    If IsInteger = True Then
                        If Char.IsDigit(e.KeyChar) = False Then
                            If e.KeyChar.ToString <> "-" Then
                                e.Handled = True
                            Else
                                If (InStr(Me.Text, "-", CompareMethod.Text)) > 0 And e.KeyChar.ToString = "-" Then e.Handled = True
                                If e.KeyChar.ToString = "-" And Me.SelectionStart <> 0 Then
                                    e.Handled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' Any key reaching here is swallowed and flips Text: "Yes" becomes "No", and
                    ' any other text, empty included, becomes "Yes".
                    If IsBoolean = True Then
                        e.Handled = True
                        If Me.Text = "Yes" Then
                            Me.Text = "No"
                            Me.BooleanValue = False
                        Else
                            Me.Text = "Yes"
                            Me.BooleanValue = True
                        End If
                    End If
            End Select


        Catch
            Throw
        End Try

    End Sub

End Class
