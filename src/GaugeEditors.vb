' Orders gauge properties for the property grid. Each converter reports that it supplies
' properties, then returns the properties of one fixed gauge type, sorted into a set order.
' PropertyDescriptorCollection.Sort puts the named properties first, in the array's order, and
' lists the rest alphabetically after them. Because the type is fixed in GetProperties, the value
' passed in does not change which properties are listed.
Imports System.ComponentModel

#Region " Arc Gauge Settings Editor "

''' <summary>Makes the properties of a labelled gauge sortable</summary>
Friend NotInheritable Class ArcGaugeSettingsConverter : Inherits TypeConverter

#Region " For sorting "

    ''' <summary>
    ''' Returning True makes the property grid call GetProperties below.
    ''' </summary>
    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

#End Region

#Region " Sorting found here "

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        'Sorting
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(LabelledGauge), attributes)
        ' Sort the properties
        Return pdc.Sort(New String() {StringResolver.Resolve(-858190935), _
                                      StringResolver.Resolve(-858191276), _
                                      StringResolver.Resolve(-858193629), _
                                      StringResolver.Resolve(-858193658), _
                                      StringResolver.Resolve(-858193646), _
                                      StringResolver.Resolve(-858193554), _
                                      StringResolver.Resolve(-858193538), _
                                      StringResolver.Resolve(-858193586), _
                                      StringResolver.Resolve(-858190860), _
                                      StringResolver.Resolve(-858193574), _
                                      StringResolver.Resolve(-858193494), _
                                      StringResolver.Resolve(-858193478), _
                                      StringResolver.Resolve(-858193515), _
                                      StringResolver.Resolve(-858193439), _
                                      StringResolver.Resolve(-858193409), _
                                      StringResolver.Resolve(-858193449), _
                                      StringResolver.Resolve(-858193880), _
                                      StringResolver.Resolve(-858193863), _
                                      StringResolver.Resolve(-858191178)})
    End Function

#End Region

End Class

#End Region

#Region " Gauge Options Editor "

''' <summary>Makes the properties of a button gauge sortable</summary>
Friend NotInheritable Class GaugeOptionsConverter : Inherits TypeConverter

#Region " For sorting "

    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

#End Region

#Region " Sorting found here "

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        'Sorting
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(ButtonGauge2), attributes)
        ' Sort the properties
        Return pdc.Sort(New String() {StringResolver.Resolve(-858190935), _
                                      StringResolver.Resolve(-858193741), _
                                      StringResolver.Resolve(-858190966), _
                                      StringResolver.Resolve(-858190876), _
                                      StringResolver.Resolve(-858190860)})
    End Function

#End Region

End Class

#End Region

#Region " Element Editors "

''' <summary>Lists the properties of a ButtonGauge: name first, then as ToLogLine writes them.</summary>
Friend NotInheritable Class AxisElementConverter : Inherits TypeConverter

    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(ButtonGauge), attributes)
        Return pdc.Sort(New String() {"GaugeName", "ButtonImage", "ActionName", "ClickArea", "LabelPosition"})
    End Function

End Class

''' <summary>Lists the properties of an ImageArcGauge: name first, then as ToLogLine writes them.</summary>
Friend NotInheritable Class ElementPropertyConverter : Inherits TypeConverter

    Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal value As Object, ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection
        Dim pdc As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(ImageArcGauge), attributes)
        ' Following ToLogLine's field order, Location covers fields 3 and 4, ClipRegionRectangle
        ' covers fields 13 to 16, and ImageFile stands for field 17.
        Return pdc.Sort(New String() {"GaugeName", "LogReference", "Location", "GaugeSize", "InnerRadius", _
                                      "GaugeDegreesStart", "GaugeDegreesRotate", "GaugeValueStart", "GaugeValueEnd", _
                                      "CapImage", "ClipRegionEnabled", "ClipRegionRectangle", "ImageFile", _
                                      "GaugeColor", "GaugePen", "IsAnticlockWise"})
    End Function

End Class

#End Region
