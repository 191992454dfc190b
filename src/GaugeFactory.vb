''' <summary>
''' Turns one split log line into a gauge object by matching its first field against each gauge
''' type's resolved type name. For ButtonGauge and TriggerGauge, the matched value is the one their
''' GaugeTypeName returns and ToLogLine writes first. A row with the first type name and exactly 22
''' fields becomes an ExtendedGaugeRecord, and any other row with that type name becomes a
''' LabelledGauge. An unrecognized type returns Nothing.
''' </summary>
NotInheritable Class GaugeFactory

    Public Shared Function Create(ByVal rowstring() As String) As GaugeBase
        Select Case rowstring(0)
            Case StringResolver.Resolve(-858193264)
                If rowstring.Length = 22 Then
                    Return New ExtendedGaugeRecord(rowstring)
                End If
                Return New LabelledGauge(rowstring)
            Case StringResolver.Resolve(-858190912)
                Return New PeakHoldBarGauge(rowstring)
            Case StringResolver.Resolve(-858191621)
                Return New NeedleGauge(rowstring)
            Case StringResolver.Resolve(-858191517)
                Return New ImageArcGauge(rowstring)
            Case StringResolver.Resolve(-858193181)
                Return New ButtonGauge2(rowstring)
            Case StringResolver.Resolve(-858191018)
                Return New ButtonGauge(rowstring)
            Case StringResolver.Resolve(-858193160)
                Return New TriggerGauge(rowstring)
            Case StringResolver.Resolve(-858190714)
                Return New SliderGauge(rowstring)
        End Select
        Return Nothing
    End Function

End Class
