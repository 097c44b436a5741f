''' <summary>
''' Answers permission and limit questions by combining a DbAccess for the open database with two
''' LicenseFeatures objects: pl, and sl, which is the one passed to SetLicenseFeatures with
''' forStructure True. LicenseFeatures starts from field defaults that InternalSetLicense changes
''' per license type, after first resolving type None from the demo and structure flags. Every get
''' reads the current objects, so replacing them through SetLicenseFeatures or SetDbAccess changes
''' later answers. Most flags are ANDed across pl and sl, a few are ORed, and MaxNodeCountJet takes
''' the larger value. Lockout, ReadOnlyLockout and AllowOpenWrite come wholly from sl when
''' sl.OverrideDbAccess is set.
''' </summary>
Public Class DbAccess

	Public [ReadOnly] As Boolean
	Public Privileged As Boolean

	''' <summary>
	''' Only Read sets ReadOnly, and every other level clears it. Privileged is not touched.
	''' </summary>
	Public Sub SetLevel(ByVal accessLevel As GlobalDeclarations.AccessLevelEnum)
		If accessLevel = GlobalDeclarations.AccessLevelEnum.Read Then
			[ReadOnly] = True
		Else
			[ReadOnly] = False
		End If
	End Sub

End Class

Public Class LicenseFeatures

#Region "Licensing stuff"

	Protected myIsStructure As Boolean

	Public ReadOnly Property IsStructure() As Boolean
		Get
			Return myIsStructure
		End Get
	End Property

	Public WebEnable As Boolean
	Public OverrideDbAccess As Boolean

	Public Lockout As GlobalDeclarations.AccessLevelEnum
	Public ReadOnlyLockout As GlobalDeclarations.AccessLevelEnum

	''' <summary>
	''' These defaults hold unless a case in InternalSetLicense assigns the field. Nothing is reset
	''' there, so a second call on the same object keeps what the first call set; for example,
	''' AllowCOM False from Basic survives a later Enterprise call.
	''' </summary>
	Public AllowWrite As Boolean = True
	Public SqlServer As Boolean = False
	Public AddRows As Boolean = True
	Public AddNodes As Boolean = True
	Public AddReference As Boolean = True
	Public EditStructure As Boolean = True
	Public EditList As Boolean = True

	Public Authoring As Boolean = False

	Public AllowWord2Structure As Boolean = True
	Public AllowCOM As Boolean = True

	Public MaxNodeCountJet As Int32 = Int32.MaxValue
	Public ApplyMaxNodeCountToRead As Boolean = False

	Public AllowFullTextSearch As Boolean = False

	Public SuppressCreateFirstLevelNodes As Boolean = False

	Public AllowGermanUi As Boolean = True

	Public IsLicensed As Boolean = True

	Public Sub SetLicense(ByVal lic As License.LicenseData)
		InternalSetLicense(lic.LicenseType, lic.IsTimeLimitLicense(), (Not lic.IsProgLicense()))
	End Sub

	Public Sub SetFeaturesForPretend()
		InternalSetLicense(License.LicensingHelpModule.LicenseType.PublishedContent, False, True)
	End Sub

	Protected Sub InternalSetLicense(ByVal lcType As License.LicensingHelpModule.LicenseType, ByVal isDemo As Boolean, ByVal isStructure As Boolean)
		myIsStructure = isStructure

		' A missing type is resolved first. A non-structure demo becomes Enterprise and any other
		' non-structure becomes Basic. A structure, demo or not, becomes Standard and is marked
		' unlicensed.
		If lcType = License.LicensingHelpModule.LicenseType.None Then
			If isDemo And (Not IsStructure) Then
				lcType = License.LicensingHelpModule.LicenseType.Enterprise
			ElseIf (Not IsStructure) Then
				lcType = License.LicensingHelpModule.LicenseType.Basic
			ElseIf IsStructure Then
				lcType = License.LicensingHelpModule.LicenseType.Standard
				IsLicensed = False
			End If
		End If

		Select Case lcType

			Case License.LicensingHelpModule.LicenseType.Standard
				Lockout = GlobalDeclarations.AccessLevelEnum.None
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.None
				OverrideDbAccess = False

				' A limit of 0 gives way in UserAccessClass.MaxNodeCountJet, which takes the
				' larger of pl and sl, so this object never lowers the other one's limit.
				MaxNodeCountJet = 0

			Case License.LicensingHelpModule.LicenseType.PublishedContent
				' With this set, UserAccessClass takes Lockout, ReadOnlyLockout and AllowOpenWrite
				' from this object. This case assigns neither lockout field, so both keep whatever
				' value they already held.
				OverrideDbAccess = True

				MaxNodeCountJet = Int32.MaxValue
				EditList = True
				AddReference = True

				SuppressCreateFirstLevelNodes = True

				AllowWord2Structure = False

			Case License.LicensingHelpModule.LicenseType.Enterprise, _
				 License.LicensingHelpModule.LicenseType.Maintenance, License.LicensingHelpModule.LicenseType.Enterprise2, _
				 License.LicensingHelpModule.LicenseType.I_Enterprise

				Lockout = GlobalDeclarations.AccessLevelEnum.None
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.None

				SqlServer = True
				AllowFullTextSearch = True


			Case License.LicensingHelpModule.LicenseType.EnterpriseReader, _
				 License.LicensingHelpModule.LicenseType.EnterpriseReader2, _
				 License.LicensingHelpModule.LicenseType.I_EnterpriseReader
				Lockout = GlobalDeclarations.AccessLevelEnum.Read
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.None

				SqlServer = True

				AllowWrite = False
				EditStructure = False
				EditList = False

				AllowCOM = False

				AllowFullTextSearch = True


			Case License.LicensingHelpModule.LicenseType.Team, _
				 License.LicensingHelpModule.LicenseType.I_Team
				Lockout = GlobalDeclarations.AccessLevelEnum.None
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.None

			Case License.LicensingHelpModule.LicenseType.Professional, _
				 License.LicensingHelpModule.LicenseType.Student, License.LicensingHelpModule.LicenseType.Professional2, _
				 License.LicensingHelpModule.LicenseType.Student2, License.LicensingHelpModule.LicenseType.I_Professional2, _
				 License.LicensingHelpModule.LicenseType.I_Student2, License.LicensingHelpModule.LicenseType.I_Professional

				Lockout = GlobalDeclarations.AccessLevelEnum.Read
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.Read
				MaxNodeCountJet = 1000
				' Of this group, only Professional, Student and I_Professional get full-text
				' search, and the other four types get False.
				AllowFullTextSearch = lcType = License.LicensingHelpModule.LicenseType.Professional OrElse lcType = License.LicensingHelpModule.LicenseType.Student OrElse lcType = License.LicensingHelpModule.LicenseType.I_Professional

			Case License.LicensingHelpModule.LicenseType.Basic
				Lockout = GlobalDeclarations.AccessLevelEnum.Read
				ReadOnlyLockout = GlobalDeclarations.AccessLevelEnum.Read

				AllowCOM = False

				MaxNodeCountJet = 500
				ApplyMaxNodeCountToRead = True

				EditList = False
				AddReference = False

		End Select

		Select Case lcType
			Case License.LicensingHelpModule.LicenseType.I_Enterprise, License.LicensingHelpModule.LicenseType.I_EnterpriseReader, License.LicensingHelpModule.LicenseType.I_Professional2, License.LicensingHelpModule.LicenseType.I_Student2, License.LicensingHelpModule.LicenseType.I_Team, License.LicensingHelpModule.LicenseType.I_Professional
				AllowGermanUi = False
		End Select
	End Sub

#End Region

	''' <summary>
	''' With True, the object resolves as a non-demo structure of type None, which means Standard
	''' with IsLicensed False and MaxNodeCountJet 0. With False, no license is applied, so every
	''' field keeps its declared default and IsStructure is False.
	''' </summary>
	Public Sub New(ByVal isStructure As Boolean)
		If isStructure Then
			InternalSetLicense(License.LicensingHelpModule.LicenseType.None, False, True)
		End If
	End Sub

End Class

Public Class UserAccessClass
	Protected pl As LicenseFeatures
	Protected sl As LicenseFeatures

	Protected dba As DbAccess

#Region "Access/Tagglines"

#Region "Lockout"

	Public ReadOnly Property Lockout() As GlobalDeclarations.AccessLevelEnum
		Get
			If sl.OverrideDbAccess Then
				Return sl.Lockout
			Else
				Return pl.Lockout
			End If
		End Get
	End Property

	Public ReadOnly Property ReadOnlyLockout() As GlobalDeclarations.AccessLevelEnum
		Get
			If sl.OverrideDbAccess Then
				Return sl.ReadOnlyLockout
			Else
				Return pl.ReadOnlyLockout
			End If
		End Get
	End Property

#End Region

#Region "SqlServer"

	Public ReadOnly Property SqlServer() As Boolean
		Get
			Return pl.SqlServer
		End Get
	End Property

#End Region

#Region "AllowFullTextSearch"
	Public ReadOnly Property AllowFullTextSearch() As Boolean
		Get
			Return pl.AllowFullTextSearch
		End Get
	End Property

#End Region

#Region "MultiUser"

	Public ReadOnly Property MultiUser() As Boolean
		Get
			' Returns False only when both lockouts are set. For example, when sl does not
			' override, a pl from Basic has both at Read and gives False, while one from
			' EnterpriseReader has ReadOnlyLockout None and gives True.
			If ReadOnlyLockout <> GlobalDeclarations.AccessLevelEnum.None AndAlso Lockout <> GlobalDeclarations.AccessLevelEnum.None Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

#End Region

#Region "AllowOpenWrite"

	Public ReadOnly Property AllowOpenWrite() As Boolean
		Get
			If sl.OverrideDbAccess Then
				Return sl.AllowWrite
			Else
				Return pl.AllowWrite
			End If
		End Get
	End Property

#End Region

#Region "AllowCreateNew"

	Public ReadOnly Property AllowCreateNew() As Boolean
		Get
			Return pl.AllowWrite
		End Get
	End Property

#End Region

#Region "AllowCOM"

	Public ReadOnly Property AllowCOM() As Boolean
		Get
			Return pl.AllowCOM
		End Get
	End Property

#End Region

#Region "AllowGermanUi"

	Public ReadOnly Property AllowGermanUi() As Boolean
		Get
			Return pl.AllowGermanUi
		End Get
	End Property

#End Region

#Region "AllowJuris"

	Public ReadOnly Property AllowJuris() As Boolean
		Get
			Return True
		End Get
	End Property

#End Region

#Region "MaxNodeCountJet"

	Public ReadOnly Property MaxNodeCountJet() As Int32
		Get
			' The default sl is built as Standard, so its limit is 0 and pl decides, for example
			' 500 for Basic. An sl from PublishedContent raises the result to Int32.MaxValue.
			Return Math.Max(sl.MaxNodeCountJet, pl.MaxNodeCountJet)
		End Get
	End Property

#End Region

#Region "ApplyMaxNodeCountToRead"

	Public ReadOnly Property ApplyMaxNodeCountToRead() As Boolean
		Get
			Return (sl.ApplyMaxNodeCountToRead Or pl.ApplyMaxNodeCountToRead)
		End Get
	End Property

#End Region

#Region "AllowWord2Structure"

	Public ReadOnly Property AllowWord2Structure() As Boolean
		Get
			Return pl.AllowWord2Structure And sl.AllowWord2Structure
		End Get
	End Property

#End Region

#Region "SuppressCreateFirstLevelNodes"

	Public ReadOnly Property SuppressCreateFirstLevelNodes() As Boolean
		Get
			Return pl.SuppressCreateFirstLevelNodes Or sl.SuppressCreateFirstLevelNodes
		End Get
	End Property

#End Region

#Region "MaxNodeCountLimit"

	Public ReadOnly Property MaxNodeCountLimit() As Int32
		Get
			' Adds a margin of 50 above the limit, so 500 becomes 550. Int32.MaxValue is returned
			' unchanged, because adding 50 to it would overflow.
			If MaxNodeCountJet = Int32.MaxValue Then
				Return MaxNodeCountJet
			Else
				Return MaxNodeCountJet + 50
			End If
		End Get
	End Property

#End Region

#Region "MaxNodeCountWarning"

	Public ReadOnly Property MaxNodeCountWarning() As Int32
		Get
			If MaxNodeCountJet = Int32.MaxValue Then
				Return MaxNodeCountJet
			Else
				Return MaxNodeCountJet
			End If
		End Get
	End Property

#End Region

#End Region

#Region "dba"

#Region "ReadOnly"

	Public ReadOnly Property [ReadOnly]() As Boolean
		Get
			Return dba.ReadOnly
		End Get
	End Property

#End Region

#End Region

#Region "Editmode"

#Region "EditStructure"

	Public ReadOnly Property EditStructureLicense() As Boolean
		Get
			Return pl.EditStructure And sl.EditStructure
		End Get
	End Property

	Public ReadOnly Property EditStructure() As Boolean
		Get
			Return Not [ReadOnly] And EditStructureLicense
		End Get
	End Property

#End Region

#Region "EditList"

	Public ReadOnly Property EditListLicense() As Boolean
		Get
			' The second term lets sl alone grant list editing when it overrides. A pl from Basic
			' has EditList False, but an sl from PublishedContent still makes this True.
			Return (pl.EditList And sl.EditList) Or (sl.OverrideDbAccess And sl.EditList)
		End Get
	End Property

	Public ReadOnly Property EditList() As Boolean
		Get
			Return Not [ReadOnly] And EditListLicense
		End Get
	End Property

#End Region

#Region "WebEnable"

	Public ReadOnly Property WebEnable() As Boolean
		Get
			Return pl.WebEnable Or pl.WebEnable
		End Get
	End Property

#End Region

#Region "EditReadOnly"

	Public ReadOnly Property EditReadOnly() As Boolean
		Get
			Return dba.Privileged
		End Get
	End Property

#End Region

#End Region

#Region "Authoring"

	Public ReadOnly Property AllowAuthoring() As Boolean
		Get
			Return pl.Authoring
		End Get
	End Property

#End Region

#Region "Taggline processing"

#Region "AddRows"

	Public ReadOnly Property AddRows() As Boolean
		Get
			' Requires EditList, so a read-only database or a missing list-editing license removes
			' row adding even when both AddRows flags are True.
			Return EditList And (pl.AddRows And sl.AddRows)
		End Get
	End Property

#End Region

#Region "AddNodes"

	Public ReadOnly Property AddNodes() As Boolean
		Get
			Return EditStructure And (pl.AddNodes And sl.AddNodes)
		End Get
	End Property

#End Region

#Region "AddReference"

	Public ReadOnly Property AddReferenceLicense() As Boolean
		Get
			Return (pl.AddReference And sl.AddReference) Or (sl.OverrideDbAccess And sl.AddReference)
		End Get
	End Property

	Public ReadOnly Property AddReference() As Boolean
		Get
			Return Not [ReadOnly] And AddReferenceLicense
		End Get
	End Property

#End Region

#End Region

	Public Sub SetDbAccess(ByVal newDbAccess As DbAccess)
		dba = newDbAccess
	End Sub


#Region "License Management"

	Public ReadOnly Property IsLicensedStructure() As Boolean
		Get
			' Is False after the parameterless constructor, because the default sl resolves to
			' Standard, which clears IsLicensed.
			Return sl.IsLicensed
		End Get
	End Property

	''' <summary>
	''' Stores lf by reference, so later changes to its public fields show up in this object's
	''' answers.
	''' </summary>
	Public Sub SetLicenseFeatures(ByVal lf As LicenseFeatures, ByVal forStructure As Boolean)
		If forStructure Then
			sl = lf
		Else
			pl = lf
		End If
	End Sub

#End Region

	Public Sub New()
		pl = New LicenseFeatures(False)
		sl = New LicenseFeatures(True)
		dba = New DbAccess
	End Sub
End Class
