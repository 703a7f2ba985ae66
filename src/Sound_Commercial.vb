Module Sound_Commercial

	''' <summary>
	''' The body is empty, so calling this does nothing.
	''' </summary>
	Sub Commercial()


	End Sub

End Module
