' Keeps one license record for the program and one for the open structure, and loads, validates
' and stores them through a LicensingHelper. CheckProgramLicense and CheckStructureLicense call
' CheckLicense, which falls back to the interactive ShowLicenseChange when a stored license is
' missing, invalid or expired. ShowLicenseChange runs either the wizard loop in ShowLicenseWizard
' or the plain license form, confirms downgrades, stores the result and then adjusts options and
' plugins in OnLicenseTypeChanged. After a successful check, ActivateLicense turns the cached
' record into a feature set on the shared UserAccess object. SetMainManager must run first,
' because the dialogs, ActivateLicense and the title properties all dereference mm or UserAccess.
Option Compare Text
Option Explicit On

Imports elvobex.manager.License
Imports elvobex.manager.deployment
Imports elvobex.manager.languages
Imports elvobex.lib
''' <summary>
''' Option Compare Text makes every string comparison in this class case-insensitive, including the
''' LicenseID comparisons in ShowStructureLicense and TakeLicenseFromFile.
''' </summary>
Friend Class LicensingManager
	
	'parent manager
    Private mm As MainManager = Nothing
	
	'loading ans saving of license data
	Private LicHelper As New LicensingHelper("-"c)
	
	''' <summary>
	''' The cached program and structure records. They are replaced as whole objects after a
	''' successful check or dialog, so GetLicenseData always returns the current instance.
	''' </summary>
	Private ProgramLicense As New LicenseData
	Private StructureLicense As New LicenseData
	
	''' <summary>
	''' Taken from the main manager in SetMainManager; ActivateLicense and ClearStructureLicense
	''' write feature sets into it.
	''' </summary>
	Protected UserAccess As UserAccessClass
	
	'gets the type of the license as a string
	Public Function GetLicenseTypeString(ByVal forStructure As Boolean) As String
		' Reads the type from whichever cached record GetLicenseData selects, so it reflects the
		' last successful check or dialog for that scope.
		Return LicensingHelper.LicTypeToString(GetLicenseData(forStructure).LicenseType, False, True)
	End Function
	
	'returns the license data
	Public Function GetLicenseData(Optional ByVal ForStructure As Boolean = False) As LicenseData
		If ForStructure Then
			Return StructureLicense
		Else
			Return ProgramLicense
		End If
	End Function
	
	'checks the program license
	Public Function CheckProgramLicense() As Boolean
		' One LicenseData object serves both attempts. Only the system-level flag changes between
		' them, and the ID stays the same.
		Dim lic As New LicenseData
		
		'first check on system level
		lic.LicenseID = "NF4:"
		lic.SetSysLicense(True)
		' The system-level check is silent, so a failure shows no dialog and falls through to the
		' user level.
		If CheckLicense(lic, True) Then
			ProgramLicense = lic
			' ProgramLicense must be assigned before ActivateLicense, which reads the cached
			' record through GetLicenseData.
			ActivateLicense(False)
			Return True
		End If
		
		'then check on user level
		lic.SetSysLicense(False)
		' The user-level check is not silent, so a missing or expired license opens the license
		' wizard here, and a valid result may be written back to storage.
		If CheckLicense(lic, False, True) Then
			ProgramLicense = lic
			ActivateLicense(False)
			Return True
		End If
		
		Return False
		
	End Function
	
	'checks the license of a structure
	Public Function CheckStructureLicense(ByVal StructureID As String, ByVal enableDemoMode As Boolean) As Boolean
		Dim lic As New LicenseData
		lic.LicenseID = StructureID
		' The demo flag is set before CheckLicense so the loader and any wizard shown from it see
		' the record in the requested mode.
		lic.Enable30DaysDemo = enableDemoMode
		If CheckLicense(lic, False, True) Then
			StructureLicense = lic
			ActivateLicense(True)
			Return True
		End If
		Return False
	End Function
	
    Protected Sub ActivateLicense(ByVal forStructure As Boolean)
        ' Builds a fresh feature set for the chosen scope from the cached record and hands it to
        ' UserAccess, replacing the feature set of that scope.
        Dim Features As New LicenseFeatures(forStructure)
        Features.SetLicense(GetLicenseData(forStructure))
        Me.UserAccess.SetLicenseFeatures(Features, forStructure)
	End Sub
	
	
	'removes the structure license
	Public Sub ClearStructureLicense(ByVal bPretendHasStructureLicense As Boolean)
		' A feature set built without any license record is installed for the structure scope,
		' which removes the structure's licensed features.
		Dim features As New LicenseFeatures(True)
        Me.UserAccess.SetLicenseFeatures(features, True)
        If bPretendHasStructureLicense Then
            'switches off features available only with license
            features.SetFeaturesForPretend()
        End If
	End Sub
	
	'shows the license dialog
	Public Sub ShowProgramLicense(Optional ByVal WithWizard As Boolean = False)
		' ProgramLicense is passed ByRef, so a license accepted in the dialog replaces the cached
		' field directly. The literal for userCancelled discards the cancel flag.
		ShowLicenseChange(ProgramLicense, False, False, WithWizard)
	End Sub
	
	'shows the structure license dialog
    Public Sub ShowStructureLicense(Optional ByVal WithWizard As Boolean = False)
        ' The licence of the open structure, under its ID (CheckStructureLicense has no caller).
        If StructureLicense.LicenseID <> mm.db.GetProjectID Then
            ' The cached record belongs to another project, so a new record keyed by the open
            ' project's ID is loaded from storage before the dialog is shown.
            StructureLicense = New LicenseData
            StructureLicense.LicenseID = mm.db.GetProjectID
            LicHelper.LoadLicense(StructureLicense)
        End If
        ShowLicenseChange(StructureLicense, False, False, WithWizard)
	End Sub
	
	''' <summary>
	''' Reads every license in the file and stores each one. It shows a success message if the file
	''' could be read, even when a single StoreLicense call failed and showed its own error. It
	''' returns False only when the file cannot be read.
	''' </summary>
	Public Function LicenseSilentRegistring(ByVal LicFileName As String) As Boolean
		Dim LicenseBuffer() As LicenseData
		
		If ReadLicenseDataFromFile(LicFileName, LicenseBuffer) Then
			For Each li As LicenseData In LicenseBuffer
				StoreLicense(li)
			Next li
            AppServices.MsgBox2(Me.mm.Form, languages.Languages.GetString(964), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, languages.Languages.GetString(963))
		Else
            AppServices.MsgBox2(Me.mm.Form, languages.Languages.GetString(965), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, languages.Languages.GetString(963))
			Return False
		End If
		
		Return True
	End Function
	
	
	Protected Sub ChangePlugins(ByVal install As Boolean)
		Dim ps As New PluginShellDeployer
		
		Try
			' The deployer's suppress flag is the inverse of install: installing clears
			' suppression and uninstalling sets it. Any exception is routed to the database
			' exception handler.
			ps.UserSuppress(Not install)
		Catch ex As Exception
			StructureOperations.HandleDBException(ex, mm)
		End Try
	End Sub
	
	''' <summary>
	''' Only program licenses affect options and plugins; structure licenses return early.
	''' </summary>
	Protected Sub OnLicenseTypeChanged(ByVal prevType As LicenseType, ByVal newLicense As LicenseData)
		If newLicense Is Nothing Then Return
		If Not newLicense.IsProgLicense Then Return
		' Moving away from Basic shows lists by default, and moving to Basic from any other type
		' hides them. For example, prevType ltNone with a new Basic license takes the downgrade
		' branch and sets HideListDefault to True.
		If prevType = LicenseType.ltBasic Then
			If newLicense.LicenseType <> LicenseType.ltBasic Then
				'change to a higher version
				Options.HideListDefault = False
				Options.WriteOptions(True)
			End If
		ElseIf newLicense.LicenseType = LicenseType.ltBasic Then
            'downgrade
			Options.HideListDefault = True
			Options.WriteOptions(True)
		End If
		
		' Basic and Viewer are the only types treated as having no plugins, so ltNone counts as
		' having had them. For example, Basic to any type other than Viewer gives hadPlugins False
		' and hasPlugins True, which calls ChangePlugins(True).
		Dim hadPlugins As Boolean = Not (prevType = LicenseType.ltBasic Or prevType = LicenseType.ltViewer)
		Dim hasPlugins As Boolean = Not (newLicense.LicenseType = LicenseType.ltBasic Or newLicense.LicenseType = LicenseType.ltViewer)
		If hadPlugins And Not hasPlugins Then
			ChangePlugins(False)
		End If
		If hasPlugins And Not hadPlugins Then
			ChangePlugins(True)
		End If
	End Sub
	
	'shows the license change dialog
	Private Function ShowLicenseChange(ByRef Lic As LicenseData, ByVal bStartup As Boolean, ByRef userCancelled As Boolean, Optional ByVal WithWizard As Boolean = False) As Boolean
		Dim bDoLicenseChange As Boolean = False
		
		' The previous type is captured before any dialog can replace Lic, so OnLicenseTypeChanged
		' later compares against the license in effect when the dialog opened.
		Dim prevLicenseType As LicenseType = LicenseType.ltNone
		If Lic IsNot Nothing Then
			prevLicenseType = Lic.LicenseType
		End If
		
        Dim LForm As New LicenseForm
        If Lic IsNot Nothing Then
			Dim resultLic As LicenseData
			If WithWizard Then
                ' The wizard returns Nothing only on cancel. Any other result has already passed
                ' its own validity and expiry check inside the wizard loop.
                resultLic = ShowLicenseWizard(Lic, LForm, New LicenseAssistantForm)
				If resultLic IsNot Nothing Then
					bDoLicenseChange = True
				Else
					userCancelled = True
					Return False
				End If
			Else
				LForm.SetData(Lic, mm)
                If AppServices.showmodaldialog(mm.Form, LForm) = DialogResult.OK Then
					resultLic = CType(LForm.LicenseInfo, LicenseData)
					bDoLicenseChange = True
				Else
					userCancelled = True
					Return False
				End If
			End If
			
			If bDoLicenseChange Then
				' A license that is invalid or expired is rejected with a message, and Lic is left
				' unchanged.
				If resultLic.IsValid And Not resultLic.IsExpired Then
					'downgrading is not allowed
					If Lic.LicenseType <> LicenseType.ltNone Then
						If resultLic.LicenseType <> Lic.LicenseType And ((resultLic.LicenseType = LicenseType.ltBasic And Lic.LicenseType <> LicenseType.ltBasic) Or (resultLic.IsTimeLimitLicense And Not Lic.IsTimeLimitLicense And Lic.LicenseType <> LicenseType.ltBasic)) Then
                            If AppServices.MsgBox2(mm.Form, languages.Languages.GetString("DlgLicWizLicenseDowngradeConfirmation", LicensingHelper.LicTypeToString(Lic.LicenseType, Lic.IsTimeLimitLicense, False), LicensingHelper.LicTypeToString(resultLic.LicenseType, resultLic.IsTimeLimitLicense, False)), MsgBoxStyle.YesNo + MsgBoxStyle.Question, languages.Languages.GetString("DlgLicWizFormTitle")) = MsgBoxResult.Yes Then
                                Lic = resultLic
                            Else
                                Return False
                            End If
                        Else
                            Lic = resultLic
                        End If
					Else
						Lic = resultLic
					End If
					Call AppServices.MsgBox2(mm.Form, languages.Languages.GetString("DlgLicWizLicenseActivated", LicensingHelper.LicTypeToString(resultLic.LicenseType, resultLic.IsTimeLimitLicense, False)), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, languages.Languages.GetString("DlgLicWizFormTitle"))
					
                    ' StoreLicense shows its own error on failure. The code continues with the
                    ' type-change handling whatever the result.
                    StoreLicense(Lic)

                    Try
                        AppServices.HourGlassShow()
                        OnLicenseTypeChanged(prevLicenseType, Lic)
                        ' At startup (the call from CheckLicense) the application is not
                        ' restarted. Otherwise a restart applies the new license.
                        If Not bStartup Then
                            AppMain.Hub.RestartApp()
                        End If

                        Return True
                    Finally
                        ' The hourglass is hidden in Finally, so it disappears even if the
                        ' type-change handling or the restart throws.
                        AppServices.hourglassHide()
                    End Try
				Else
                    Call AppServices.MsgBox2(mm.Form, languages.Languages.GetString(646), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgLicWizFormTitle"))
					Return False
				End If
			End If
		End If
		Return False
	End Function
	
	'checks if the license is still valid and if it is expired.
	'asks the user if ne must be changed. In this case an import/change Dialog will be shown.
	'saves the license if allowed.
	'returns TRUE if a valid license that is not expired is present
	Private Function CheckLicense(ByRef CurrentLicense As LicenseData, Optional ByVal Silent As Boolean = False, Optional ByVal mayStoreLicense As Boolean = False) As Boolean
		Dim txt As String
		
        ' A stored license is loaded into CurrentLicense. If it is valid and storing is allowed,
        ' it is written back without a previous type before the expiry is checked.
        If LicHelper.LoadLicense(CurrentLicense) Then
            If CurrentLicense.IsValid Then
                If mayStoreLicense Then
                    LicHelper.StoreLicense(CurrentLicense, False, LicenseType.ltNone)
                End If

                'license is not expired?
                If CurrentLicense.IsExpired = False Then
                    Return True
                Else
                    If Not Silent Then
                        'license expired
                        If CurrentLicense.IsExpired Then
                            txt = languages.Languages.GetString(429) & Environment.NewLine & Environment.NewLine & languages.Languages.GetString(430) & Environment.NewLine & Environment.NewLine & languages.Languages.GetString(432)
                            Call AppServices.MsgBox2(mm.Form, txt, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Nothing)
                        End If
                    End If
                End If
            End If
        End If
		
        ' The license change dialog is reached whenever no valid, unexpired license was returned
        ' above. Silent calls skip it and report False.
        If Not Silent Then
            Dim bReactvate As Boolean

            ShowLicenseChange(CurrentLicense, True, bReactvate, True)

            'activation not successful or expired
            If Not CurrentLicense.IsValid OrElse CurrentLicense.IsExpired Then
                Return False
            End If

            Return True
        Else
            Return False
        End If
		
	End Function
	
	'shows the license wizard and will show "normal" license dialog if the user wishes
	Private Function ShowLicenseWizard(ByVal CurLicense As LicenseData, ByVal licenseForm As LicenseForm, ByVal LicenseAssistantForm As LicenseAssistantForm) As LicenseData
		'new license
		Dim bShowWizard As Boolean = True
		Dim bDone As Boolean = False
		' newLic keeps the current ID, so generated basic or evaluation licenses and file lookups
		' target the same program or structure.
		Dim newLic As New LicenseData
		Dim hasSplash As Boolean = False
        Dim SendRegistrationData As Boolean = False

		newLic.LicenseID = CurLicense.LicenseID
		Do
			bDone = False
			' Two phases alternate. The wizard phase shows the assistant, and a Prev or Next
			' result switches to the second phase on the next pass. That phase reads the same
			' WizardResult again to open the license form (Prev) or the file picker (Next), then
			' switches back.
			If bShowWizard Then
                LicenseAssistantForm.SetMode(CurLicense, mm)
				' A visible splash screen is hidden so it does not cover the modal wizard, and it
				' is shown again once the loop exits with a license.
				If AppMain.SplashScreen IsNot Nothing Then
					If AppMain.SplashScreen.Visible Then
						AppMain.SplashScreen.Hide()
						hasSplash = True
					End If
				End If
                AppServices.showmodaldialog(mm.Form, LicenseAssistantForm)
                Select Case LicenseAssistantForm.WizardResult
                    Case LicWizardResult.lwrFalse
                        ' Declining the evaluation creates a basic license only for a program
                        ' license that is not already Basic. For a structure license this branch
                        ' does nothing, so the loop shows the wizard again.
                        If CurLicense.IsProgLicense Then
                            If CurLicense.LicenseType = LicenseType.ltBasic Then
                                AppServices.MsgBox2(mm.Form, languages.Languages.GetString("DlgLicWizB2BNotice"), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgLicWizFormTitle"))
                            Else
                                If LicHelper.CreateBasicLicense(newLic) IsNot Nothing Then
                                    bDone = True
                                End If
                            End If
                        End If
                    Case LicWizardResult.lwrTrue
                        If CurLicense.LicenseType <> LicenseType.ltNone Then
                            ' For an existing license, an evaluation starts only if the demo
                            ' manager allows a new timespan. Otherwise the remaining days are
                            ' reported and the loop repeats.
                            If Not CurLicense.DemoLicenseManager.CanStartTimespan Then
                                AppServices.MsgBox2(mm.Form, languages.Languages.GetString("DlgLicWizDemoLicenseNotice", CurLicense.GetDaysLeft), MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgLicWizFormTitle"))
                            Else
                                Dim txt As String
                                txt = languages.Languages.GetString("DlgLicWizBeginEvalQuestion")
                                If CurLicense.LicenseType <> LicenseType.ltBasic Then
                                    txt = txt & Environment.NewLine & Environment.NewLine & languages.Languages.GetString("DlgLicWizBasicVersionAfter30DaysDemoWarning")
                                End If
                                If AppServices.MsgBox2(mm.Form, txt, MsgBoxStyle.YesNo + MsgBoxStyle.Question, languages.Languages.GetString("DlgLicWizFormTitle")) = MsgBoxResult.Yes Then
                                    LicHelper.CreateEvaluationLicense(newLic)
                                    bDone = True
                                End If
                            End If
                        Else
                            LicHelper.CreateEvaluationLicense(newLic)
                            bDone = True
                        End If
                    Case LicWizardResult.lwrUserWantsPrev
                        bShowWizard = False
                    Case LicWizardResult.lwrUserWantsNext
                        bShowWizard = False
                    Case LicWizardResult.lwrCancel
                        ' Cancel is the only exit that returns Nothing. The splash screen is not
                        ' shown again on this path.
                        Return Nothing
                End Select
            Else
                Select Case LicenseAssistantForm.WizardResult
                    Case LicWizardResult.lwrUserWantsNext
                        'load from file
                        If TakeLicenseFromFile(newLic) Then
                            bDone = True
                        End If
                    Case LicWizardResult.lwrUserWantsPrev
                        'show license details form
                        licenseForm.SetData(CurLicense, mm)
                        If AppServices.showmodaldialog(mm.Form, licenseForm) = DialogResult.OK Then
                            newLic = CType(licenseForm.LicenseInfo, LicenseData)
                            bDone = True
                        End If

                End Select
                bShowWizard = True
            End If
            If bDone Then
                ' The loop ends only once a candidate is valid and unexpired. A bad candidate is
                ' reset and reported, and the loop goes round again.
                If newLic.IsValid AndAlso Not newLic.IsExpired Then

                    'all ok, we can quit the loop
                    SendRegistrationData = True
                Else
                    newLic.Reset(True)
                    AppServices.MsgBox2(mm.Form, languages.Languages.GetString(428), MsgBoxStyle.Exclamation, languages.Languages.GetString("DlgLicWizFormTitle"))
                End If
            End If
        Loop While Not SendRegistrationData
        If hasSplash And Not AppMain.SplashScreen Is Nothing Then
            AppMain.SplashScreen.Show()
        End If

        Return newLic

	End Function
	
	'takes license data from file
	Public Function TakeLicenseFromFile(ByRef Lic As LicenseData) As Boolean
		
		Dim ofd As New OpenFileDialog
        ofd.Title = languages.Languages.GetString("DlgLicWizLicenseFilePick")
        ofd.Filter = languages.Languages.GetString("DlgLicWizLicenseFilePickFilterText") & " (*.nl4)|*.nl4"
		ofd.Multiselect = False
		ofd.CheckFileExists = True
		
        If AppServices.showmodaldialog(mm.Form, ofd) = DialogResult.OK Then
			Dim LicenseBuffer() As LicenseData
			
			If ReadLicenseDataFromFile(ofd.FileName, LicenseBuffer) Then
				For Each mitem As LicenseData In LicenseBuffer
					With mitem
						' A program-license request takes the first program license in the file.
						' Any other request takes the first entry whose LicenseID matches,
						' compared case-insensitively. It returns False on a cancelled picker, an
						' unreadable file or no match.
						If Lic.IsProgLicense Then
							If .IsProgLicense Then
								Lic = mitem
								Return True
							End If
						ElseIf Lic.LicenseID = .LicenseID Then
							Lic = mitem
							Return True
						End If
					End With
				Next mitem
				
			End If
			Return False
		Else
			Return False
		End If
		
	End Function
	
	'stores the license and shows an error message if necessary
	Private Function StoreLicense(ByVal L As LicenseData) As Boolean
		Dim PrevType As LicenseType
		
		' The helper's previous-type result is compared afterwards. Only a differing type triggers
		' the option and plugin changes.
		If Not LicHelper.StoreLicense(L, False, PrevType) Then
            Call AppServices.MsgBox2(mm.Form, languages.Languages.GetString("DlgLicWizLicenseSavingError"), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, languages.Languages.GetString("DlgLicWizFormTitle"))
            Return False
        End If

        If PrevType <> L.LicenseType Then
            OnLicenseTypeChanged(PrevType, L)
        End If
        Return True

    End Function
	
	''' <summary>
	''' The default indexed property gives a long description of what a license covers. That is a
	''' fixed text for the program, or a label, a line break and the open database title for a
	''' structure.
	''' </summary>
	Default Public ReadOnly Property GetObjectOfLicenseLong(ByVal lic As LicenseData) As String
		Get
			If lic.IsProgLicense Then
				Return languages.Languages.GetString(612)
			Else
                Return languages.Languages.GetString(427) & Environment.NewLine & mm.db.GetTitle
			End If
		End Get
	End Property
	
	Public ReadOnly Property GetObjectOfLicenseShort(ByVal lic As LicenseData) As String
		Get
			If lic.IsProgLicense Then
				Return languages.Languages.GetString(351)
			Else
                ' The short form puts the same structure title on one line after a label and a
                ' colon.
                Return languages.Languages.GetString(202) & ": " & mm.db.GetTitle
			End If
		End Get
	End Property
	

    Friend Sub SetMainManager(ByVal mm_ As MainManager)
        mm = mm_
        ' UserAccess is cached from the manager here, so it must be called before any check or
        ' ActivateLicense.
        UserAccess = mm.UserAccess
    End Sub

	Friend Sub HandleEvent(ByVal ev As controls.NfEvent)
		With ev
			Select Case .Type
				Case controls.NfEvent.EventTypeEnum.StartApp
                    ' Only StartApp acts. It replaces mm with the event's manager but leaves
                    ' UserAccess as SetMainManager set it.
                    mm = ev.MainManager
				Case controls.NfEvent.EventTypeEnum.StartDB
				Case controls.NfEvent.EventTypeEnum.FinishDB
				Case controls.NfEvent.EventTypeEnum.FinishApp
			End Select
		End With
	End Sub
End Class
