' Lets the property grid show a needle gauge's properties in a fixed order rather than its default
' one.
Imports System.ComponentModel

Friend NotInheritable Class NeedleGaugeConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Returning True makes the grid ask GetProperties for the list.
    ''' </summary>
    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' Descriptors come from the NeedleGauge type, filtered by the grid's attributes; the value
        ' argument is not consulted.
        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(NeedleGauge), attributes)
        Dim order(13) As String
        order(0) = StringResolver.Resolve(-858190935)
        order(1) = StringResolver.Resolve(-858191276)
        order(2) = StringResolver.Resolve(-858191193)
        order(3) = StringResolver.Resolve(-858191178)
        order(4) = StringResolver.Resolve(-858191869)
        order(5) = StringResolver.Resolve(-858191845)
        order(6) = StringResolver.Resolve(-858191226)
        order(7) = StringResolver.Resolve(-858191204)
        order(8) = StringResolver.Resolve(-858191748)
        order(9) = StringResolver.Resolve(-858191805)
        order(10) = StringResolver.Resolve(-858191781)
        order(11) = StringResolver.Resolve(-858191683)
        order(12) = StringResolver.Resolve(-858191730)
        order(13) = StringResolver.Resolve(-858191635)
        ' Sort places the named properties first in array order, and the rest follow by name.
        Return properties.Sort(order)
    End Function
End Class
