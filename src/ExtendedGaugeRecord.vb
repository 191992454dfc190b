''' <summary>
''' A labelled gauge read from the shorter 22-field line, which lacks the five peak fields (20 to
''' 24): fields 0 to 19 as LabelledGauge, 20 the notes, 21 empty. No peak is shown, and it saves in
''' the full labelled layout.
''' </summary>
Friend NotInheritable Class ExtendedGaugeRecord
    Inherits LabelledGauge

    Public Sub New(ByVal rowstring() As String)
        MyBase.New(rowstring, False)
        SetNotes(ParseHelpers.DecodeNewlines(rowstring(20)))
        SetRedrawNeeded(False)
    End Sub

End Class
