''' <summary>
''' Callbacks that a listener receives, each given the CountingSwitch that raised it.
''' </summary>
Public Interface ICountingSwitchListener
	Sub Increased(ByVal source As CountingSwitch)
	Sub Decreased(ByVal source As CountingSwitch)
	Sub Deactivated(ByVal source As CountingSwitch)
	Sub Activated(ByVal source As CountingSwitch)
End Interface
