''' <summary>
''' Holds one integer goal type as a plain value type.
''' </summary>
Public Structure ConsumerGoalStandard
	Dim GoalType As Integer
End Structure
