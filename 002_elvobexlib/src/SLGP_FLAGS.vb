''' <summary>
''' Bit flags that can be combined with Or; each member uses a separate bit.
''' </summary>
<Flags()> _
Public Enum SLGP_FLAGS As Integer
	SLGP_SHORTPATH = 1
	SLGP_UNCPRIORITY = 2
	SLGP_RAWPATH = 4
End Enum
