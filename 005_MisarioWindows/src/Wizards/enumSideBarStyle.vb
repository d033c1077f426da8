Namespace Wizards
	''' <summary>
	''' Details whether the sidebar draws as a gradient or an
	''' image
	''' </summary>
	Public Enum enumSideBarStyle
		''' <summary>
		''' Display the image in the background of the sidebar
		''' </summary>
		Image
		''' <summary>
		''' Display a gradient in the background of the sidebar
		''' </summary>
		Gradient
	End Enum

End Namespace
