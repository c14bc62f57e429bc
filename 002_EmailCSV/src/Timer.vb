' Stops or restarts a System.Threading.Timer by setting its due time and period together.
Imports System.Threading

Module Timer

	Public Sub PauseTimer(ByRef oTimer As System.Threading.Timer)
		' Any exception here, such as from a disposed timer, is ignored.
		Try
			oTimer.Change(System.Threading.Timeout.Infinite, System.Threading.Timeout.Infinite)
		Catch ex As Exception

		End Try
	End Sub

	Public Sub ActivateTimer(ByRef oTimer As System.Threading.Timer, ByVal TimerInterval As Integer)
		oTimer.Change(TimerInterval, TimerInterval)
	End Sub

End Module
