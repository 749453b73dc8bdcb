''' <summary>
''' Typed list of BindingObjectClass entries built on CollectionBase, whose inner List stores them
''' in insertion order and whose indexer casts items back to BindingObjectClass. The three-argument
''' Add builds an entry from an instance, property name and column name, leaving PropertyValue
''' Nothing until a caller sets it.
''' </summary>
Public Class BindingObjectCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal ListIndex As Integer) As BindingObjectClass
        Get
            Return CType(List.Item(ListIndex), BindingObjectClass)
        End Get
        Set(ByVal value As BindingObjectClass)
            List.Item(ListIndex) = value
        End Set
    End Property

    Overloads Sub Add(ByVal pBindingObject As BindingObjectClass)
        List.Add(pBindingObject)
    End Sub

    Overloads Sub Add(ByVal pBindingObject As Object, ByVal PropertyName As String, ByVal BindColumnName As String)

        Dim bindingobject As New BindingObjectClass

        bindingobject.BindColumnName = BindColumnName
        bindingobject.ObjectInstance = pBindingObject
        bindingobject.PropertyName = PropertyName
        bindingobject.PropertyValue = Nothing
        List.Add(bindingobject)

    End Sub

End Class
