' Shared per-user PageSearch options, kept in one application section, for Ctrl+F handling, input
' width and highlighting.
Imports net.talnotra.UserOption

Module OptionModule

	Public appsecOption As New CurrentUserApplicationSection("belbeno Inc.", "PageSearch", "Option")
	Public optControlF As New BooleanOption(appsecOption, "ControlF", False, True)
	Public optInputWidth As New IntegerOption(appsecOption, "InputWidth", 120, IntegerOption.LIMITWAY.OVER, 180, True)
	Public optHighLight As New BooleanOption(appsecOption, "HighLight", False, True)

End Module
