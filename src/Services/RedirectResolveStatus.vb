Namespace Services
	''' <summary>
	''' Represents the result of a redirect resolution attempt.
	''' </summary>
	Public Enum RedirectResolveStatus
		''' <summary>
		''' Resolved is the first member, so it is the default value (0).
		''' </summary>
		Resolved
		Failed
		Captcha
		Throttled
	End Enum
End Namespace
