' Keeps the tendon dialog's options between sessions in My.Settings and handles the dialog's
' buttons, checkbox toggles, picks in the drawing and window dragging. save_current_settings
' copies the shared fields and control states into the settings and saves them, and Button3_Click
' reads them back into both the controls and the shared fields. The pick handlers hide the form
' while the AutoCAD editor prompts, then show it again on every exit path. Several CheckedChanged
' handlers clear their text boxes when toggled, so any code that sets a checkbox must fill the
' related boxes afterwards. The drag, mousex and mousey fields link the mouse handlers that move
' the borderless form.
Imports System.IO
Imports System.Math

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Imports CAD_Assist_Common_Library.CA_Common_Functions

Partial Public Class PT_Works
	Inherits System.Windows.Forms.Form

	'#####################################################################
	'Save Current Setting Before Clicking OK for next use
	'#####################################################################
	Sub save_current_settings()

		' Layer names and the prefix come from the shared fields that the apply logic fills, not
		' from the text boxes. Offsets and the radius further down are taken straight from control
		' text.
		My.Settings.TWTendon_Prefix = TendonLayer_Prefix
		My.Settings.TWTendPrefix_No = tendonlayer_prefix_no
		My.Settings.TWTendon_Layer_Selected = TendonLayer_Selected
		If chbExcelDatabase.Checked = True Then
			My.Settings.TW_UseTendonDatabase = True
		Else
			My.Settings.TW_UseTendonDatabase = False
		End If
		' The database path is stored whether or not the Excel option is ticked, so it survives
		' switching back to layer prefixes.
		My.Settings.TW_TendonDataFile = database_file
		My.Settings.TWVerticalInterLayer = vertical_intersecting_line_layer
		My.Settings.TWPlanInterLayer = plan_intersecting_line_layer
		My.Settings.TWInsertionPointX = point_insertion_point.X
		My.Settings.TWInsertionPointY = point_insertion_point.Y
		My.Settings.TWInsertionPointZ = point_insertion_point.Z
		My.Settings.TWOffsetDirection = cmbOutputDirection.Text
		My.Settings.TWOffsetDistance = txbOffsetDistance.Text
		' TWPlusPlan is written only while the web-control option is ticked. Otherwise the
		' previously stored value is kept for the next time it is enabled.
		If chbWebControl.Checked = True Then
			My.Settings.TWCables_Plan = True
			If chbPlusPlan.Checked = True Then
				My.Settings.TWPlusPlan = True
			Else
				My.Settings.TWPlusPlan = False
			End If
		Else
			My.Settings.TWCables_Plan = False
		End If
		If chbXCoorAlongVertical.Checked = True Then
			My.Settings.TW_XCoorAlongVertical = True
		Else
			My.Settings.TW_XCoorAlongVertical = False
		End If
		If chbExporttoExcel.Checked = True Then
			My.Settings.TW_ExportToExcel = True
		Else
			My.Settings.TW_ExportToExcel = False
		End If
		If chbVertInverse.Checked = True Then
			My.Settings.TW_vertInverse = True
		Else
			My.Settings.TW_vertInverse = False
		End If
		If chbVertInverse.Checked = True Then
			My.Settings.TW_vertInverse = True
		Else
			My.Settings.TW_vertInverse = False
		End If
		If chbPlanProfile.Checked = True Then
			My.Settings.TWSet_PlanProfile = True
		Else
			My.Settings.TWSet_PlanProfile = False
		End If
		My.Settings.TWPlanInsertionPointX = plan_insertion_point.X
		My.Settings.TWPlanInsertionPointY = plan_insertion_point.Y
		My.Settings.TWPlanInsertionPointZ = plan_insertion_point.Z
		My.Settings.TWPlanRadius = txbPlanRadius.Text
		My.Settings.Tw_PlanOffsetDirection = cmbPlanOutputDirection.Text
		My.Settings.TW_PlanOffsetDistance = txbPlanOffsetDistance.Text
		If chbPlanPlotBoth.Checked = True Then
			My.Settings.TW_PlanBothSide = True
		Else
			My.Settings.TW_PlanBothSide = False
		End If

		' The elongation parameters are saved only when elongation is enabled. Unticking it leaves
		' the last saved values in place.
		If chb_Elongation.Checked = True Then
			My.Settings.TW_Elong_YesNo = True
			My.Settings.TW_Elong_Eps = txbElong_Eps.Text
			My.Settings.TW_Elong_JackStress = txbElong_JStress.Text
			My.Settings.TW_Elong_k = txbElong_Wobble_Fric.Text
			My.Settings.TW_Elong_mu = txbElong_Curv_Fric.Text
		Else
			My.Settings.TW_Elong_YesNo = False
		End If

		If chbCustomProfile.Checked Then
			My.Settings.TW_Custom_Plan_YesNo = True
		Else
			My.Settings.TW_Custom_Plan_YesNo = False
		End If

		' Clearing TW_FirstUse marks that settings have been stored at least once, and Save writes
		' the user-scoped settings to disk.
		My.Settings.TW_FirstUse = False
		My.Settings.Save()

	End Sub
	''' <summary>
	''' error_occured is cleared first so that a failure from an earlier click cannot block this
	''' one. main_apply_button is expected to set it on any failure, and the form closes only when
	''' it stays False.
	''' </summary>
	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		error_occured = False
		main_apply_button()
		If error_occured = True Then
			Exit Sub
		End If

		Me.Close()

	End Sub

	''' <summary>
	''' The "plus plan" option only makes sense with the web-control option, so its visibility
	''' follows that checkbox.
	''' </summary>
	Private Sub chbWebControl_CheckedChanged(sender As Object, e As EventArgs) Handles chbWebControl.CheckedChanged
		If chbWebControl.Checked = False Then
			chbPlusPlan.Visible = False
		Else
			chbPlusPlan.Visible = True
		End If
	End Sub

	''' <summary>
	''' Restores the last saved settings. The guide-line status labels go back to "not selected"
	''' because guide-line selections are not read from the settings, as the closing message tells
	''' the user.
	''' </summary>
	Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

		error_occured = False
		lbl1.Visible = False
		lbl_Not1.Visible = True
		lbl2.Visible = False
		lbl_Not2.Visible = True


		If My.Settings.TW_UseTendonDatabase = True Then
			lblTendonLayers.Text = "Path of Excel Database of Tendons"
			cmbPrefixNumbers.Visible = False
			' Changing this checkbox fires CheckBox1_CheckedChanged, which blanks txbTendonLayer,
			' so the text must be assigned after the Checked change, as it is here.
			chbExcelDatabase.Checked = True
			txbTendonLayer.Text = My.Settings.TW_TendonDataFile

		Else
			lblTendonLayers.Text = "Prefix of Layers containing Tendons"
			cmbPrefixNumbers.Visible = True
			chbExcelDatabase.Checked = False
			txbTendonLayer.Text = Nothing
			cmbPrefixNumbers.Text = My.Settings.TWTendPrefix_No

			txbTendonLayer.Text = My.Settings.TWTendon_Prefix
		End If

		database_file = My.Settings.TW_TendonDataFile


		TendonLayer_Prefix = My.Settings.TWTendon_Prefix
		tendonlayer_prefix_no = My.Settings.TWTendPrefix_No
		TendonLayer_Selected = My.Settings.TWTendon_Layer_Selected
		txbVerticalLayer.Text = My.Settings.TWVerticalInterLayer
		txbPlanLayer.Text = My.Settings.TWPlanInterLayer
		vertical_intersecting_line_layer = My.Settings.TWVerticalInterLayer
		plan_intersecting_line_layer = My.Settings.TWPlanInterLayer

		' The stored point keeps full precision, but the text box shows whole numbers. Math.Round
		' uses banker's rounding, so (12.6, 2.5, 3.5) displays as "13,2,4".
		point_insertion_point = New Point3d(My.Settings.TWInsertionPointX, My.Settings.TWInsertionPointY, My.Settings.TWInsertionPointZ)

		Dim tx As Double
		Dim ty As Double
		Dim tz As Double
		tx = Round(My.Settings.TWInsertionPointX, 0)
		ty = Round(My.Settings.TWInsertionPointY, 0)
		tz = Round(My.Settings.TWInsertionPointZ, 0)


		txbInsertionPoint.Text = tx & "," & ty & "," & tz

		cmbOutputDirection.Text = My.Settings.TWOffsetDirection
		txbOffsetDistance.Text = My.Settings.TWOffsetDistance


		' The shared offset fields are loaded here as well, so an apply without editing the boxes
		' still has values.
		offset_distance = My.Settings.TWOffsetDistance
		offset_direction = My.Settings.TWOffsetDirection
		' Setting chbWebControl fires its handler, which shows or hides chbPlusPlan to match.
		If My.Settings.TWCables_Plan = True Then
			chbWebControl.Checked = True
			If My.Settings.TWPlusPlan = True Then
				chbPlusPlan.Checked = True
			Else
				chbPlusPlan.Checked = False
			End If

		Else
			chbWebControl.Checked = False
		End If

		If My.Settings.TW_XCoorAlongVertical = True Then
			chbXCoorAlongVertical.Checked = True
		Else
			chbXCoorAlongVertical.Checked = False
		End If

		If My.Settings.TW_ExportToExcel = True Then
			chbExporttoExcel.Checked = True
		Else
			chbExporttoExcel.Checked = False
		End If

		If My.Settings.TW_vertInverse = True Then
			chbVertInverse.Checked = True
		Else
			chbVertInverse.Checked = False
		End If

		' Ticking chbPlanProfile fires chbTendonCurve_CheckedChanged, which blanks the plan text
		' boxes. The boxes are therefore filled after the checkbox is set.
		If My.Settings.TWSet_PlanProfile = True Then
			chbPlanProfile.Checked = True
			plan_insertion_point = New Point3d(My.Settings.TWPlanInsertionPointX, My.Settings.TWPlanInsertionPointY, My.Settings.TWPlanInsertionPointZ)
			tx = Round(My.Settings.TWPlanInsertionPointX, 0)
			ty = Round(My.Settings.TWPlanInsertionPointY, 0)
			tz = Round(My.Settings.TWPlanInsertionPointZ, 0)
			txbPlanInsertionPoint.Text = tx & "," & ty & "," & tz
			txbPlanRadius.Text = My.Settings.TWPlanRadius
			cmbPlanOutputDirection.Text = My.Settings.Tw_PlanOffsetDirection
			txbPlanOffsetDistance.Text = My.Settings.TW_PlanOffsetDistance

		Else
			chbPlanProfile.Checked = False
		End If

		' The elongation handler also clears its boxes on toggle, so they are filled after
		' ticking. mu, kw, Eps and jacking_stress are loaded only when elongation was saved as
		' enabled.
		If My.Settings.TW_Elong_YesNo = True Then
			chb_Elongation.Checked = True
			txbElong_Eps.Text = My.Settings.TW_Elong_Eps
			txbElong_JStress.Text = My.Settings.TW_Elong_JackStress
			txbElong_Wobble_Fric.Text = My.Settings.TW_Elong_k
			txbElong_Curv_Fric.Text = My.Settings.TW_Elong_mu
			mu = My.Settings.TW_Elong_mu
			kw = My.Settings.TW_Elong_k
			Eps = My.Settings.TW_Elong_Eps
			jacking_stress = My.Settings.TW_Elong_JackStress
		Else
			chb_Elongation.Checked = False
		End If

		If My.Settings.TW_PlanBothSide = True Then
			chbPlanPlotBoth.Checked = True
		Else
			chbPlanPlotBoth.Checked = False
		End If

		If My.Settings.TW_Custom_Plan_YesNo = True Then
			chbCustomProfile.Checked = True
		Else
			chbCustomProfile.Checked = False
		End If


		' Makes OK available again and restores the Cancel caption after a restore.
		btnOK.Visible = True
		btnCancel.Text = "Cancel"
		MsgBox("Please select the Guide Lines again. All other settings have been restored to Last used settings.", MsgBoxStyle.Information, CADAssist_name)

	End Sub

	Private Sub Button1_Click_2(sender As Object, e As EventArgs) Handles Button1.Click

		' Opens the tendon settings editor modally, so this form waits until it is closed.
		Dim TendonList_Form As New Tendon_Settings_Modify()
		TendonList_Form.ShowDialog()
	End Sub

	''' <summary>
	''' Switches the meaning of txbTendonLayer between an Excel file path and a layer prefix. It
	''' clears the box in both directions so a value of one kind is not read as the other.
	''' </summary>
	Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles chbExcelDatabase.CheckedChanged
		If chbExcelDatabase.Checked = True Then
			lblTendonLayers.Text = "Path of Excel Database of Tendons"
			cmbPrefixNumbers.Visible = False
			txbTendonLayer.Text = ""
		Else
			lblTendonLayers.Text = "Prefix of Layers containing Tendons"
			cmbPrefixNumbers.Visible = True
			txbTendonLayer.Text = ""
		End If
	End Sub

	Private Sub Button4_Click(sender As Object, e As EventArgs) Handles btnPlanInsertionPoint.Click
		' Picks the plan profile origin in the drawing. The form is hidden so the user can click
		' in the model space.
		Dim Current_Doc As Document = Core.Application.DocumentManager.MdiActiveDocument
		Dim cur_db As Database = Current_Doc.Database
		Dim ed As Editor = Current_Doc.Editor
		Dim userPointSelected As PromptPointResult

		Me.Hide()
		Dim ppo As New PromptPointOptions("")
		' With AllowNone, pressing Enter returns a non-OK status, which the check below treats
		' like Cancel.
		ppo.AllowNone = True
		ppo.Message = vbLf & "Select the Insertion point i.e. (0,0), from where you want to generate the modified plan profile: "
		userPointSelected = Current_Doc.Editor.GetPoint(ppo)

		If userPointSelected.Status <> PromptStatus.OK Then
			ed.WriteMessage(vbLf)
			ed.WriteMessage("Nothing Selected.")
			ed.WriteMessage(vbLf)
			Me.Show()
			Exit Sub
		End If

		' plan_insertion_point keeps the exact picked coordinates. Only the displayed text is
		' rounded to whole units.
		plan_insertion_point = userPointSelected.Value
		Dim xpoint As Double
		Dim ypoint As Double
		Dim zpoint As Double
		xpoint = Round(plan_insertion_point.X, 0)
		ypoint = Round(plan_insertion_point.Y, 0)
		zpoint = Round(plan_insertion_point.Z, 0)
		If userPointSelected.Status = PromptStatus.Cancel Then

			Me.Show()
			Exit Sub
		End If

		txbPlanInsertionPoint.Text = xpoint & "," & ypoint & "," & zpoint

		ed.WriteMessage(vbLf)

		Me.Show()

	End Sub


	Private Sub chbTendonCurve_CheckedChanged(sender As Object, e As EventArgs) Handles chbPlanProfile.CheckedChanged


		' The plan text boxes are cleared on every toggle, so re-ticking starts with empty radius,
		' point and offset boxes.
		If chbPlanProfile.Checked = True Then

			gpbCurvedAddon.Visible = True
			txbPlanInsertionPoint.Text = ""
			txbPlanRadius.Text = ""
			txbPlanOffsetDistance.Text = ""
		Else
			gpbCurvedAddon.Visible = False
			txbPlanInsertionPoint.Text = ""
			txbPlanRadius.Text = ""
			txbPlanOffsetDistance.Text = ""
		End If

		' "Plot both sides" applies to either plan-profile mode, so it stays visible while either
		' checkbox is ticked.
		If chbCustomProfile.Checked = True Or chbPlanProfile.Checked = True Then
			chbPlanPlotBoth.Visible = True
		Else
			chbPlanPlotBoth.Visible = False
		End If

	End Sub


'######################################### MOUSE CONTROL Start ##############################################

	Private Sub PT_Works_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
		' Records the cursor's offset from the form's top-left corner. For example, a cursor at
		' (500,300) on a form at (450,280) gives offsets of 50 and 20.
		drag = True
		mousex = Windows.Forms.Cursor.Position.X - Me.Left
		mousey = Windows.Forms.Cursor.Position.Y - Me.Top
	End Sub

	Private Sub PT_Works_MouseHover(sender As Object, e As EventArgs) Handles MyBase.MouseHover
		Cursor = System.Windows.Forms.Cursors.SizeAll
	End Sub

	Private Sub PT_Works_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub

	Private Sub PT_Works_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
		' Keeps that offset while dragging. With the offsets above, moving the cursor to (600,350)
		' places the form at (550,330).
		If drag Then
			Me.Top = Windows.Forms.Cursor.Position.Y - mousey
			Me.Left = Windows.Forms.Cursor.Position.X - mousex
		End If
	End Sub

	Private Sub PT_Works_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
		drag = False
	End Sub

	'######################################### MOUSE CONTROL End ##############################################

	Private Sub chb_Elongation_CheckedChanged(sender As Object, e As EventArgs) Handles chb_Elongation.CheckedChanged
		' The four elongation boxes are emptied on both ticking and unticking, so values must be
		' re-entered or restored through Button3_Click.
		If chb_Elongation.Checked = True Then
			gpbElongation.Visible = True
			txbElong_Curv_Fric.Text = ""
			txbElong_Eps.Text = ""
			txbElong_Wobble_Fric.Text = ""
			txbElong_JStress.Text = ""
		Else
			gpbElongation.Visible = False
			txbElong_Curv_Fric.Text = ""
			txbElong_Eps.Text = ""
			txbElong_Wobble_Fric.Text = ""
			txbElong_JStress.Text = ""
		End If


	End Sub


	Private Sub chbCustomProfile_CheckedChanged(sender As Object, e As EventArgs) Handles chbCustomProfile.CheckedChanged
		' lbl3 is hidden in both branches so that a count from an earlier selection is never shown
		' after a toggle.
		If chbCustomProfile.Checked = True Then
			btnCustomProfile.Visible = True
			lbl_Not3.Visible = True
			lbl3.Visible = False
		Else
			btnCustomProfile.Visible = False
			lbl_Not3.Visible = False
			lbl3.Visible = False
		End If

		If chbCustomProfile.Checked = True Or chbPlanProfile.Checked = True Then
			chbPlanPlotBoth.Visible = True
		Else
			chbPlanPlotBoth.Visible = False
		End If

	End Sub

	''' <summary>
	''' Lets the user select up to 20 polylines as plan-profile guides. The guides go into
	''' custom_plan_guideline_multiple, and their count goes into no_of_custom_plans.
	''' </summary>
	Private Sub btnCustomProfile_Click(sender As Object, e As EventArgs) Handles btnCustomProfile.Click

		lbl3.Visible = False
		lbl_Not3.Visible = True

		' The form is hidden during the selection prompt and shown again on every exit path below.
		Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
		Dim db As Database = doc.Database
		Dim ed As Editor = doc.Editor
		Me.Hide()
		Dim userselected As PromptSelectionResult
		Dim Pline As DBObject
		Dim count As Integer
		Dim userSelectOption As New PromptSelectionOptions
		userSelectOption.AllowSubSelections = False
		userSelectOption.AllowDuplicates = False
		userSelectOption.MessageForAdding =
			vbLf & "Select one or more polylines, to be used as reference, to generate the Plan Profiles of Tendons: "
		userselected = ed.GetSelection(userSelectOption)

		Using tr As Transaction = db.TransactionManager.StartTransaction()
			Try
				' Leaving here without a commit lets the Using block dispose the transaction,
				' which rolls it back. Nothing is modified, because objects are only opened for
				' reading.
				If userselected.Status <> PromptStatus.OK Then
					no_of_custom_plans = 0
					ed.WriteMessage(vbLf)
					ed.WriteMessage("Nothing Selected.")
					ed.WriteMessage(vbLf)
					Me.Show()
					Exit Sub

				End If
				Dim acSSet As SelectionSet = userselected.Value
				Dim idarrayMultiple As ObjectId() = acSSet.GetObjectIds()
				count = 1

				For Each objID As ObjectId In idarrayMultiple
					Pline = tr.GetObject(objID, OpenMode.ForRead)
					' The exact runtime type name is compared, so only lightweight Polyline
					' objects are accepted. Other selected entities, such as lines or 2D/3D
					' polylines, are skipped without a message.
					If Pline.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Polyline" Then

						' Slots are filled from index 1 upward, so valid guide lines occupy 1 to
						' no_of_custom_plans and index 0 is left unset. Polylines past the twentieth
						' are only counted, for the limit check below.
						If count <= 20 Then custom_plan_guideline_multiple(count) = Pline
						count = count + 1

					End If

				Next

				' count starts at 1 and is advanced once per accepted polyline. For example, 3
				' polylines among 5 selected objects leave count at 4, giving 3.
				no_of_custom_plans = count - 1

				' Any count of more than 20 resets no_of_custom_plans to 0 and leaves before the
				' commit. Entries already written stay in the array, but the zero count marks them
				' as unused.
				If no_of_custom_plans <= 20 Then

				Else
					no_of_custom_plans = 0
					MsgBox("Max number of Polylines, to be used as reference, to generate the Plan Profiles of Tendons is limited to 20 Nos. Please Check.",
														vbCritical, CADAssist_name)
					Me.Show()
					Exit Sub
				End If

				' A selection with objects but no lightweight polylines reaches this branch. It
				' reports the problem and leaves the count at zero.
				If no_of_custom_plans >= 1 Then
					lbl3.Visible = True
					lbl_Not3.Visible = False
					lbl3.Text = "Selected -> " & no_of_custom_plans
				Else
					MsgBox("Please select atleast one Polyline, to be used as reference, to generate the Plan Profiles of Tendons.",
									vbCritical, CADAssist_name)
					no_of_custom_plans = 0
				End If


				' The commit only ends the read-only transaction. The selected polylines are held
				' through the shared array, not changed.
				tr.Commit()
			Catch es As Exception
				' Any exception is written to the command line and the transaction is aborted. The
				' form is still shown again below.
				ed.WriteMessage(es.ToString())
				tr.Abort()
			End Try
		End Using
		ed.WriteMessage(vbLf)
		Me.Show()
	End Sub
End Class
