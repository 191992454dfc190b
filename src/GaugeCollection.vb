''' <summary>
''' Typed wrapper over CollectionBase that holds GaugeBase items.
''' </summary>
<System.Reflection.DefaultMember("Item")> _
Friend NotInheritable Class GaugeCollection
	Inherits CollectionBase

#Region "Members Methods"
	Public Sub New()

	End Sub

	Public Function GetGauge(ByVal index As Integer) As GaugeBase
		' DirectCast throws if the stored item is not a GaugeBase, and an index outside 0 to Count
		' - 1 makes the underlying list throw.
		Return DirectCast(List(index), GaugeBase)
	End Function

	Public Sub SetGauge(ByVal index As Integer, ByVal item As GaugeBase)
		List(index) = item
	End Sub

	Public Function AddGauge(ByVal gauge As GaugeBase) As Integer
		' Returns the zero-based position at which the gauge was appended.
		Return List.Add(gauge)
	End Function

	Public Function IndexOfGauge(ByVal gauge As GaugeBase) As Integer
		' Returns -1 when the gauge is not in the list.
		Return List.IndexOf(gauge)
	End Function

	Public Sub InsertGauge(ByVal index As Integer, ByVal gauge As GaugeBase)
		List.Insert(index, gauge)
	End Sub

	Public Sub RemoveGauge(ByVal gauge As GaugeBase)
		' Only the first matching entry is removed.
		List.Remove(gauge)
	End Sub

	Public Function ContainsGauge(ByVal gauge As GaugeBase) As Boolean
		Return List.Contains(gauge)
	End Function
#End Region


End Class
