' Orders the property grid entries for PeakHoldBarGauge. It reports that properties are supported
' and takes the type's descriptors, filtered by the grid's attributes. It then sorts them by
' thirteen resolved property names so those appear first, in that order.
Imports System.ComponentModel
Imports System.Reflection
Imports Microsoft.VisualBasic
Imports System
Imports System.Drawing.Design
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.IO.Stream
Imports System.Drawing.Imaging

NotInheritable Class NumericGaugeConverter
    Inherits TypeConverter
    Public Overloads Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        ' Since we are implementing the GetProperties method below,
        ' return true to indicate GetProperties is supported.
        Return True
    End Function
    Public Overloads Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
            ByVal value As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' Descriptors are read from the PeakHoldBarGauge type rather than from value, so every
        ' instance gets the same list.
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(PeakHoldBarGauge), attributes)
        Dim order(12) As String
        order(0) = StringResolver.Resolve(-858190935)
        order(1) = StringResolver.Resolve(-858191276)
        order(2) = StringResolver.Resolve(-858191193)
        order(3) = StringResolver.Resolve(-858191178)
        order(4) = StringResolver.Resolve(-858191226)
        order(5) = StringResolver.Resolve(-858191204)
        order(6) = StringResolver.Resolve(-858191128)
        order(7) = StringResolver.Resolve(-858191164)
        order(8) = StringResolver.Resolve(-858191157)
        order(9) = StringResolver.Resolve(-858191142)
        order(10) = StringResolver.Resolve(-858191575)
        order(11) = StringResolver.Resolve(-858191559)
        order(12) = StringResolver.Resolve(-858191598)
        ' The names in order lead the result in array order; any other property follows
        ' alphabetically.
        Return props.Sort(order)

    End Function 'GetProperties

End Class
