' Enumerates QKM_STYLES as Short values: disabled, one to three characters, or custom.
Option Strict On
Option Explicit On
Public Enum QKM_STYLES As Short
	DISABLED = 0
	ONECHAR = 1
	TWOCHARS = 2
	THREECHARS = 3
	CUSTOM = 4
End Enum
