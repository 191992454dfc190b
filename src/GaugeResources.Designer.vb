Option Strict On
Option Explicit On

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Module GaugeResources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringResolver.Resolve(-858187667), GetType(GaugeResources).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetAddGaugeBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858190375), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetBringForwardBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858187691), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetCopyBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858190445), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetReact2PCGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858187616), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetLineGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858187590), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetArcGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858187632), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetLabelGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858187530), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetSAE2GaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858187575), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetRelayGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858185949), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetImageCapacityGaugeDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858185921), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized string.
    '''</summary>
    Friend Function GetStaticImageDefault() As String
        Return GetResourceManager().GetString(StringResolver.Resolve(-858185965), resourceCulture)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetDeleteBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858185880), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetMenuTitleBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858185859), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetPaintBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858185920), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetSendBackwardBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858185900), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function

    '''<summary>
    '''  Looks up a localized resource of type System.Drawing.Bitmap.
    '''</summary>
    Friend Function GetTestBitmap() As System.Drawing.Bitmap
        Dim obj As Object = GetResourceManager().GetObject(StringResolver.Resolve(-858185819), resourceCulture)
        Return CType(obj, System.Drawing.Bitmap)
    End Function
End Module
