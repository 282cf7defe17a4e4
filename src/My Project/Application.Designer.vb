Namespace My

	Partial Friend Class MyApplication

		<Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.Mass_Ip_Adder.frmIpMain
		End Sub

	End Class

End Namespace
