' Keeps a list of form controls to be checked, each wrapped with a display name, an error message
' and a flag that starts as True. Controls are matched by their Name property through late
' binding, compared without regard to case. Lookup by control, replacement and removal all go
' through GetIndex and act on the first entry whose name matches. Adding never checks for
' duplicates, so a second entry with the same name cannot be reached by name.
Option Explicit On 

Public Class ValidationControlCollection
    Inherits CollectionBase


    Public Default Property Item(ByVal ListIndex As Integer) As ValidationControl
        Get
            Item = CType(List(ListIndex), ValidationControl)
        End Get
        Set(ByVal Value As ValidationControl)
            List(ListIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing control returns Nothing; an unknown control gets a fresh ValidationControl that is
    ''' not added, so changes to it are lost; the setter ignores unknown controls.
    ''' </summary>
    Public Default Property Item(ByVal pControl As Object) As ValidationControl
        Get
            If IsNothing(pControl) Then
                Exit Property
            End If
            If GetIndex(pControl.Name) < 0 Then
                Item = New ValidationControl
            Else
                Item = CType(List(GetIndex(pControl.Name)), ValidationControl)
            End If
        End Get
        Set(ByVal Value As ValidationControl)
            If IsNothing(pControl) Then
                Exit Property
            End If
            If GetIndex(pControl.Name) < 0 Then
                Exit Property
            End If
            List(GetIndex(pControl.Name)) = Value
        End Set
    End Property

    ''' <summary>
    ''' Linear scan returning the first match or -1; every stored entry must hold a control with a
    ''' Name, since each one is read until a match is found.
    ''' </summary>
    Public Function GetIndex(ByVal ControlName As String) As Integer
        Dim a As Integer

        For a = 0 To Count - 1

            If Item(a).ControlObj.name.toupper = ControlName.ToUpper Then
                Return a
            End If

        Next a

        Return -1
    End Function

    Public Sub Add(ByRef pControl As Object, ByVal pDisplayName As String)
        If IsNothing(pControl) Then
            Exit Sub
        End If
        Dim a As New ValidationControl
        a.ControlObj = pControl
        a.DisplayName = pDisplayName
        ' The default message is built from the display name, so Customer gives Please enter
        ' Customer.
        a.ErrorMessage = "Please enter " & pDisplayName
        List.Add(a)
    End Sub

    Public Sub Add(ByRef pControl As Object, ByVal pDisplayName As String, ByVal pErrorMessage As String)
        If IsNothing(pControl) Then
            Exit Sub
        End If
        Dim a As New ValidationControl
        a.ControlObj = pControl
        a.DisplayName = pDisplayName
        a.ErrorMessage = pErrorMessage
        List.Add(a)
    End Sub

    Public Sub Add(ByRef pControl As Object)
        If IsNothing(pControl) Then
            Exit Sub
        End If
        Dim a As New ValidationControl
        a.ControlObj = pControl
        ' With no display name given, the control's Name serves both as display name and in the
        ' default message.
        a.DisplayName = CStr(pControl.name)
        a.ErrorMessage = "Please enter " + pControl.name
        List.Add(a)
    End Sub

    Public Sub Add(ByVal pControl As ValidationControl)
        If IsNothing(pControl) Then
            Exit Sub
        End If

        List.Add(pControl)
    End Sub

    Public Sub Remove(ByVal pControl As Object)
        Dim a As Integer

        If IsNothing(pControl) Then
            Exit Sub
        End If
        ' Only the first entry with a matching name is removed; later duplicates remain.
        a = GetIndex(pControl.name)
        If a < 0 Then
            Exit Sub
        End If

        List.RemoveAt(a)

    End Sub
End Class


Public Class ValidationControl

    Private _control As Object
    Private _displayname As String
    Private _errormessage As String
    ''' <summary>
    ''' Entries start with this flag set to True.
    ''' </summary>
    Private _validate As Boolean = True

    Public Property Validate() As Boolean
        Get
            Return _validate
        End Get
        Set(ByVal Value As Boolean)
            _validate = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object so any control can be stored; the collection reads its Name through late
    ''' binding.
    ''' </summary>
    Public Property ControlObj() As Object
        Get
            Return _control
        End Get
        Set(ByVal Value As Object)
            _control = Value
        End Set
    End Property

    Public Property DisplayName() As String
        Get
            Return _displayname
        End Get
        Set(ByVal value As String)
            _displayname = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
        End Set
    End Property
End Class
