' Holds eight loose text fields as a plain container; it has no methods, so callers read and write
' the fields directly.
Imports System.Security
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design
Imports System.Drawing.Imaging

NotInheritable Class GaugeTextData

    Friend Text1 As String
    Friend Text2 As String
    Friend Text3 As String
    Friend Text4 As String
    Friend Text5 As String
    Friend Text6 As String
    Friend Text7 As String
    Friend Text8 As String

End Class
