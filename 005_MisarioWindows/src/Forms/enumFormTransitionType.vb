Namespace Forms
	''' <summary>
	''' The types of transitions available
	''' </summary>
	<CLSCompliant(True)>
	Public Enum enumFormTransitionType
		''' <summary>
		''' The transition fades in or fades out
		''' </summary>
		Fade
		''' <summary>
		''' The transition starts at the center of the form and expands out
		''' </summary>
		Center
		''' <summary>
		''' The transition moves from the left side of the form to the right
		''' </summary>
		SlideLeftToRight
		''' <summary>
		''' The transition moves from the right side of the form to the left
		''' </summary>
		SlideRightToLeft
		''' <summary>
		''' The transition moves from the top of the form to the bottom
		''' </summary>
		SlideTopToBottom
		''' <summary>
		''' The transition moves from the bottom of the form to the top
		''' </summary>
		SlideBottomToTop
		''' <summary>
		''' The transition moves from the top-left corner of the form to the bottom-right
		''' </summary>
		SlideTopLeftToBottomRight
		''' <summary>
		''' The transition moves from the bottom-right corner of the form to the top-left
		''' </summary>
		SlideBottomRightToTopLeft
		''' <summary>
		''' The transition moves from the bottom-left corner of the form to the top-right
		''' </summary>
		SlideBottomLeftToTopRight
		''' <summary>
		''' The transition moves from the top-right corner of the form to the bottom-left
		''' </summary>
		SlideTopRightToBottomLeft
	End Enum

End Namespace
