''' <summary>
''' Stand-in for the program's string store. The real store hides the program's own strings behind
''' numeric keys; they stay hidden, so this returns each key's own text (invariant culture) and
''' does no lookup or decoding. A job that needs a hidden string stops at its key.
''' </summary>
Friend Module StringResolver

    Friend Function Resolve(ByVal id As Integer) As String
        Return id.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
