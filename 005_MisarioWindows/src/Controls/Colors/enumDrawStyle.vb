' Six draw styles, one for each HSB or RGB color component.
Namespace Controls.Colors

	Public Enum enumDrawStyle
		Hue
		Saturation
		Brightness
		Red
		Green
		Blue
	End Enum

End Namespace
