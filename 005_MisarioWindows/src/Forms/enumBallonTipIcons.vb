' Renames ToolTipIcon values and adds Blank, numbered 4, just past ToolTipIcon's values.
Namespace Forms
	<CLSCompliant(True)> _
	Public Enum enumBallonTipIcons
		None = ToolTipIcon.None
		Info = ToolTipIcon.Info
		Exclamation = ToolTipIcon.Warning
		Critical = ToolTipIcon.Error
		Blank = 4
	End Enum

End Namespace
