' Two type converters fix the order in which a property grid lists gauge properties. Each one
' reports that it supports properties and asks TypeDescriptor for one gauge type's descriptors,
' filtered by the given attributes. It then returns those descriptors sorted by a fixed list of
' resolved property names. BarGaugeConverter reads SliderGauge's properties, and
' TriggerGaugeConverter reads TriggerGauge's.
Imports System.ComponentModel
Imports System.Reflection

NotInheritable Class BarGaugeConverter
    Inherits TypeConverter
    Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
            ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' The descriptors come from the SliderGauge type whatever instance is passed as value, so
        ' the order list must name SliderGauge properties.
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(SliderGauge), attributes)
        Dim order(18) As String
        order(0) = StringResolver.Resolve(-858190935)
        order(1) = StringResolver.Resolve(-858191276)
        order(2) = StringResolver.Resolve(-858193899)
        order(3) = StringResolver.Resolve(-858193820)
        order(4) = StringResolver.Resolve(-858193813)
        order(5) = StringResolver.Resolve(-858193797)
        order(6) = StringResolver.Resolve(-858193845)
        order(7) = StringResolver.Resolve(-858193755)
        order(8) = StringResolver.Resolve(-858193554)
        order(9) = StringResolver.Resolve(-858193538)
        order(10) = StringResolver.Resolve(-858193586)
        order(11) = StringResolver.Resolve(-858190860)
        order(12) = StringResolver.Resolve(-858193439)
        order(13) = StringResolver.Resolve(-858193409)
        order(14) = StringResolver.Resolve(-858193449)
        order(15) = StringResolver.Resolve(-858193658)
        order(16) = StringResolver.Resolve(-858193880)
        order(17) = StringResolver.Resolve(-858193863)
        order(18) = StringResolver.Resolve(-858191178)
        ' Sort puts the named properties first, in array order, and the remaining properties
        ' follow alphabetically.
        Return props.Sort(order)
    End Function
End Class

NotInheritable Class TriggerGaugeConverter
    Inherits TypeConverter
    Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
            ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' TriggerGauge carries this converter as its TypeConverter attribute, so its grid lists
        ' these four names first.
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(TriggerGauge), attributes)
        Dim order(3) As String
        order(0) = StringResolver.Resolve(-858190935)
        order(1) = StringResolver.Resolve(-858193728)
        order(2) = StringResolver.Resolve(-858193710)
        order(3) = StringResolver.Resolve(-858193863)
        Return props.Sort(order)
    End Function
End Class
