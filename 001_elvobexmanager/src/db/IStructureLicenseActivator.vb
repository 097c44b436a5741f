' Declares one project license check that takes a privilege flag.
Namespace db
	Public Interface IStructureLicenseActivator

		Function CheckProjectLicense(bPrivileged as Boolean) as Boolean

	End Interface

End Namespace
