''' <summary>
''' Holds one binding entry: an object instance, the name of one of its properties, a column name to
''' bind that property to, and a stored value. The class only stores and returns these four fields.
''' Nothing here reads or writes the named property on the instance, or checks any field.
''' </summary>
Public Class BindingObjectClass

    Private _bindingcolumnname As String
    Private _propertyname As String
    Private _propertyvalue As Object
    Private _objectinstance As Object

    Public Property ObjectInstance() As Object
        Get
            Return _objectinstance
        End Get
        Set(ByVal Value As Object)
            _objectinstance = Value
        End Set
    End Property

    Public Property PropertyName() As String
        Get
            Return _propertyname
        End Get
        Set(ByVal Value As String)
            _propertyname = Value
        End Set
    End Property

    Public Property BindColumnName() As String
        Get
            Return _bindingcolumnname
        End Get
        Set(ByVal Value As String)
            _bindingcolumnname = Value
        End Set
    End Property

    Public Property PropertyValue() As Object
        Get
            Return _propertyvalue
        End Get
        Set(ByVal Value As Object)
            _propertyvalue = Value
        End Set
    End Property


End Class
