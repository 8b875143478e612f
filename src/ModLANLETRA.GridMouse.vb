' Turns mouse and keyboard input on Form1's grid picture box into edits of the grid values and of
' elliptical regions held in two arrays, scotoma when CheckBox1 is checked and scotoma_Meta
' otherwise, whose columns 0 to 3 hold centre X, centre Y, width and height. MouseDown stores the
' raw start point in StartMouseX/StartMouseY and uses GetCurScotoma to choose between drawing a
' new outline (bDrawScotom) and moving the hit region (bMoveScotom). MouseMove then appends
' zoom-scaled points to scotmanuell or moves the region's centre. MouseUp closes the outline and
' fits or rotates an ellipse, and MouseClick uses the shared start point and resets it to -1.
' KeyUp handles navigation over the picture box, Delete, search, Ctrl shortcuts, Escape and
' flicker paging.
Partial Module ModLANLETRA


	''' <summary>
	''' Handles a left click in one of three ways: it changes a grid value along the active
	''' direction, places the current region's centre, or in calibration mode records a calibration
	''' offset.
	''' </summary>
	Public Sub PicB1__MouseClick(ByRef frm As Form1, e As System.Windows.Forms.MouseEventArgs)
		WriteLog("Do ModLANLETRA.PicB1__MouseClick from:" & e.ToString & vbNewLine &
							"  notChangeable: " & CStr(notChangeable), 1100, 0, 0, True)
		If notChangeable Then Exit Sub
		' An outline with at least four points is finished by MouseUp, so a click is ignored while
		' one exists.
		If iDrawScotomCount > 2 Then Exit Sub
		If bMoveScotom = True Then Exit Sub
		' When any meta marks exist, both direction boxes are forced on, drawing stops and a
		' message replaces the click edit.
		If GetMetaMarkCount() > 0 Then
			If frm.cbVert.Checked = False Then frm.cbVert.Checked = True
			If frm.cbHori.Checked = False Then frm.cbHori.Checked = True
			bDrawScotom = False
			frm.PicB1.Refresh()
			MsgBox_(mellanoFontMSG, Sh(224), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
			Exit Sub
		End If

		' From here on any runtime error is logged at L0 and Resume Next continues with the
		' following statement, so one failing step does not abort the rest of the handler.
		On Error GoTo L0
		Dim ticks As String = ""
		Dim Knick As Integer
		Dim tscotmanuell As Integer

		Dim primNode As Integer
		Dim file As Integer
		Dim iXMPmax As Integer = 0
		Dim iX As Integer
		Dim iY As Integer
		Dim iXmin As Integer
		Dim iXmax As Integer
		Dim iYmin As Integer
		Dim iYmax As Integer
		Dim Button As MouseButtons

		iX = 0
		iY = 0
		Dim chgVal As Integer
		Dim chgIsNeg As Boolean

		bRedrawActiv = False
		bDrawScotom = False

		' Grid origin offset subtracted from iXMP/iYMP below, e.g. AFeldDim 20 gives (600 / 20) *
		' 50 = 1500.
		Dim midX As Integer = CInt((600 / AFeldDim) * 50)
		Dim midY As Integer = midX

		WriteLog("MouseClick ChgIsFree: " & ChgIsFree, 999, 0, 0, True)
		If ChgIsFree = False Then Exit Sub
		WriteLog("MouseClick bDrawScotom: " & bDrawScotom, 999, 0, 0, True)
		WriteLog("MouseClick CheckBox1.Checked, cbHori.Checked, cbVert.Checked: " &
						 frm.CheckBox1.Checked & DelimNames & frm.cbHori.Checked & DelimNames & frm.cbVert.Checked, 999, 0, 0, True)
		If allowDoubleMode Then Exit Sub
		' Below the lWinOSThres Windows version and in vertical mode, X is shifted right by half a
		' cell, e.g. AFeldBreite 30 adds 15 pixels.
		If lWinOs < lWinOSThres And frm.cbVert.Checked = True Then iX = CInt(e.X + AFeldBreite / 2) Else iX = e.X
		iY = e.Y
		Dim pt As Point
		Dim ptmax As Point
		' pt gets the current region's centre and ptmax gets 75% of its half size, e.g. width 40
		' gives 40 / 2 * 0.75 = 15.
		If frm.CheckBox1.Checked = True Then
			pt.X = scotoma_Meta(scotomaCur_Meta, 0)
			pt.Y = scotoma_Meta(scotomaCur_Meta, 1)
			ptmax.X = CInt(scotoma_Meta(scotomaCur_Meta, 2) / 2 * 0.75)    '*0.75, da sonst der Nullpunkt zu nahe am Ellipsenrand >Error bei Grafiboferflächengrösse erstellen
			ptmax.Y = CInt(scotoma_Meta(scotomaCur_Meta, 3) / 2 * 0.75)
		Else
			pt.X = scotoma(scotomaCur, 0)
			pt.Y = scotoma(scotomaCur, 1)
			ptmax.X = CInt(scotoma(scotomaCur, 2) / 2 * 0.75)
			ptmax.Y = CInt(scotoma(scotomaCur, 3) / 2 * 0.75)
		End If

		If e.Button = Windows.Forms.MouseButtons.Left Then
			iXMPmax = iX
			iXmax = iX
			iYmax = iY
			Dim ptm As System.Drawing.Point
			ptm.X = iX
			ptm.Y = iY

			If CalibrationMode = False Then


				If ChgIsFree Then
					If frm.CheckBox1.Checked = False Then
						' GetMouseLine runs first, and chgVal is then recomputed in whichever
						' direction branch applies.
						chgVal = GetMouseLine(frm, iXmax, iYmax)

						If (frm.cbVert.Checked = True And frm.cbHori.Checked = False) Or allowDoubleMode Then
							' The change is the click X minus the line position (iXMP - midX) *
							' AFeldBreite, damped by ClickSensitivity. For example iX 200, iXMP
							' 1505, midX 1500 and AFeldBreite 30 give 200 - 150 = 50, and
							' sensitivity 0.8 reduces that to CInt(50 * 0.2) = 10.
							chgVal = CInt(iX - (iXMP - midX) * AFeldBreite)
							If chgVal > 0 Then chgIsNeg = True
							chgVal = CInt(chgVal * (1.0 - ClickSensitivity))

							' A change that rounds to zero becomes +1 when the raw value was
							' positive and -1 otherwise, so every click moves the value by at
							' least one step.
							If chgVal = 0 Then
								If chgIsNeg Then chgVal = 1 Else chgVal = -1
							End If
							WriteLog("MouseClick chgVal: " & chgVal, 999, 0, 0, True)
							' The vertical change uses row iYmax - 1 and the flags 1, 0, 0. The
							' horizontal branch below uses row iYmax and the flags 1, 1, 1.
							ChgAmslerFeldWerte(frm, chgVal, iYmax - 1, iXmax - 1, 1, 0, 0, False)
						End If
						If (frm.cbHori.Checked = True And frm.cbVert.Checked = False) Or allowDoubleMode Then
							chgVal = CInt(iY - (iYMP - midY) * AFeldBreite)
							If chgVal > 0 Then chgIsNeg = True
							chgVal = CInt(chgVal * (1.0 - ClickSensitivity))

							If chgVal = 0 Then
								If chgIsNeg Then chgVal = 1 Else chgVal = -1
							End If
							WriteLog("MouseClick chgVal: " & chgVal, 999, 0, 0, True)
							ChgAmslerFeldWerte(frm, chgVal, iYmax, iXmax - 1, 1, 1, 1, False)
						End If
						If frm.cbHori.Checked = True And frm.cbVert.Checked = True Then
							' The centre is placed only when MouseDown kept the same meta region
							' current. Otherwise the new index is just remembered, so the next
							' click on it places the centre.
							If scotomaCur_Meta = scotomaOld_Meta Then

								' A press recorded by MouseDown wins over the click position. The
								' reset to -1 afterwards makes a later click without a new press
								' use its own coordinates.
								If StartMouseX <> -1 And StartMouseY <> -1 Then
									iYmax = StartMouseY
									iXMPmax = StartMouseX
								End If

								scotoma_Meta(scotomaCur_Meta, 0) = iXMPmax
								HasChanged = True
								scotoma_Meta(scotomaCur_Meta, 1) = iYmax
								If Not HasChanged Then
									If iXMPmax > iX - winPadding And
										iXMPmax < iX + winPadding Then
										scotoma_Meta(scotomaCur_Meta, 2) = (iXMPmax - scotoma_Meta(scotomaCur_Meta, 0)) * 2
										If scotoma_Meta(scotomaCur_Meta, 2) < 0 Then scotoma_Meta(scotomaCur_Meta, 2) = scotoma_Meta(scotomaCur_Meta, 2) * -1
									End If
									If iYmax > iY - winPadding And
										iYMP < iY + winPadding Then
										scotoma_Meta(scotomaCur_Meta, 3) = (iYmax - scotoma_Meta(scotomaCur_Meta, 1)) * 2
										If scotoma_Meta(scotomaCur_Meta, 3) < 0 Then scotoma_Meta(scotomaCur_Meta, 3) = scotoma_Meta(scotomaCur_Meta, 3) * -1
									End If
								End If
								frm.PicB1.Refresh()
								StartMouseX = -1 : StartMouseY = -1
							Else
								scotomaOld_Meta = scotomaCur_Meta
							End If

						End If

						Pause(MouseDelay)
					Else
						' Same centre placement as above, applied to the scotoma array when
						' CheckBox1 is checked.
						If scotomaCur = scotomaOld Then

							If StartMouseX <> -1 And StartMouseY <> -1 Then
								iYmax = StartMouseY
								iXMPmax = StartMouseX
							End If

							scotoma(scotomaCur, 0) = iXMPmax
							HasChanged = True
							scotoma(scotomaCur, 1) = iYmax
							If Not HasChanged Then
								If iXMPmax > iX - winPadding And
														iXMPmax < iX + winPadding Then
									scotoma(scotomaCur, 2) = (iXMPmax - scotoma(scotomaCur, 0)) * 2
									If scotoma(scotomaCur, 2) < 0 Then scotoma(scotomaCur, 2) = scotoma(scotomaCur, 2) * -1
								End If
								If iYmax > iY - winPadding And
														iYMP < iY + winPadding Then
									scotoma(scotomaCur, 3) = (iYmax - scotoma(scotomaCur, 1)) * 2
									If scotoma(scotomaCur, 3) < 0 Then scotoma(scotomaCur, 3) = scotoma(scotomaCur, 3) * -1
								End If
							End If
							frm.PicB1.Refresh()
							StartMouseX = -1 : StartMouseY = -1
						Else
							scotomaOld = scotomaCur
						End If
						Pause(MouseDelay)
					End If
				End If
			Else
				Dim px, py As Integer
				' px/py give the top-left of a calibration dot of diameter CalibPointD centred on
				' the click.
				px = CInt(e.X - CalibPointD / 2)
				py = CInt(e.Y - CalibPointD / 2)
				CalibReferenzPunkt.X = CInt(frm.PicB1.Height / 2)
				CalibReferenzPunkt.Y = CalibReferenzPunkt.X 'Circles radius
				' Up to rounding this reduces to the click's offset from the reference point, with
				' X negated and Y kept. For example a height of 600 and a click at (320, 290) give
				' a reference of 300, MouseCalibX -20 and MouseCalibY -10.
				MouseCalibX = CInt((px - CalibReferenzPunkt.X + CalibPointD / 2) * (-1))
				MouseCalibY = CInt((py - CalibReferenzPunkt.Y + CalibPointD / 2) * 1)
				CalibP2.X = px
				CalibP2.Y = py

				Exit Sub

			End If

		End If
		bDrawScotom = False

		Exit Sub

L0:
		WriteLog("ModLANLETRA.PicB1_MouseClick: " & Err.Description, logmode, Err.Number, 0, True)
		Resume Next
	End Sub

	''' <summary>
	''' Starts a left-button gesture. StartMouseX/Y keep raw pixels, while x/y are divided by
	''' ZoomFaktorAmsler (zoom 2 turns (300, 200) into (150, 100)) because scotmanuell stores
	''' unzoomed points.
	''' </summary>
	Public Sub PicB1__MouseDown(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.MouseEventArgs)
		WriteLog("Do ModLANLETRA.PicB1_MouseDown from:" & sender.ToString & vbNewLine &
											"  notChangeable: " & CStr(notChangeable), 1100, 0, 0, True)
		If notChangeable Then Exit Sub
		Dim x As Integer = CInt(e.X / ZoomFaktorAmsler)
		Dim y As Integer = CInt(e.Y / ZoomFaktorAmsler)

		If bRedrawActiv Then Exit Sub

		On Error GoTo L0

		Dim tscotmanuell As Integer
		Dim i As Integer
		Dim scot, scot_Meta As Integer
		Dim scotfound As Boolean


		If bRedrawActiv Then Exit Sub

		If e.Button = Windows.Forms.MouseButtons.Left Then
			StartMouseX = e.X : StartMouseY = e.Y


			' A press inside an existing region selects it for moving. A press outside (-1) starts
			' a new outline whose first point is stored at index 0.
			If frm.CheckBox1.Checked Then
				scotomaOld = scotomaCur
				scot = GetCurScotoma(frm, scotoma, StartMouseX, StartMouseY)
				If scot > -1 Then scotomaCur = scot
				If scot = -1 Then
					bDrawScotom = True 'and InRange() check.
					bMoveScotom = False
					' The loop clears every outline point except the last array element.
					For i = 0 To UBound(scotmanuell) - 1
						scotmanuell(i).X = 0 : scotmanuell(i).Y = 0
					Next
					iDrawScotomCount = 0
					scotmanuell(iDrawScotomCount).X = x
					scotmanuell(iDrawScotomCount).Y = y

				Else
					bDrawScotom = False
					bMoveScotom = True
				End If
			Else
				' Same selection on scotoma_Meta, except the outline buffer is reset whether or
				' not a region was hit. A move therefore starts here with a count of 0, while in
				' the branch above a move keeps the previous count.
				scotfound = True
				scotomaOld_Meta = scotomaCur_Meta


				scot_Meta = GetCurScotoma(frm, scotoma_Meta, StartMouseX, StartMouseY)
				If scot_Meta > -1 Then scotomaCur_Meta = scot_Meta
				If scot_Meta = -1 Then
					bDrawScotom = True 'and InRange() check.
					bMoveScotom = False
				Else
					bDrawScotom = False
					bMoveScotom = True
				End If

				For i = 0 To UBound(scotmanuell) - 1
					scotmanuell(i).X = 0 : scotmanuell(i).Y = 0
				Next
				iDrawScotomCount = 0
				scotmanuell(iDrawScotomCount).X = CInt(e.X / ZoomFaktorAmsler)
				scotmanuell(iDrawScotomCount).Y = CInt(e.Y / ZoomFaktorAmsler)
			End If
		End If
		Exit Sub

L0:
		WriteLog("ModLANLETRA.PicB1_MouseDown: " & Err.Description, logmode, Err.Number, 0, True)
		Resume Next

	End Sub

	''' <summary>
	''' While the left button is held, either extends the outline being drawn or drags the selected
	''' region's centre.
	''' </summary>
	Public Sub PicB1__MouseMove(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.MouseEventArgs)

		On Error GoTo L0
		WriteLog("Do ModLANLETRA.PicB1_MouseDown from:" & sender.ToString & vbNewLine &
			"  notChangeable: " & CStr(notChangeable), 1100, 0, 0, True)
		If notChangeable Then Exit Sub
		If bRedrawActiv Then Exit Sub
		Dim x As Integer = CInt(e.X / ZoomFaktorAmsler)
		Dim y As Integer = CInt(e.Y / ZoomFaktorAmsler)

		If e.Button = Windows.Forms.MouseButtons.Left Then
			If bDrawScotom Then
				If iDrawScotomCount < iscotomdrawMax Then
					' A point is added only if it lies more than 1 away in Manhattan distance,
					' e.g. (10,10) to (11,10) is skipped and (11,11) is kept. The count stops at
					' iscotomdrawMax.
					scotdelta = Math.Abs(scotmanuell(iDrawScotomCount).X - x) + Math.Abs(scotmanuell(iDrawScotomCount).Y - y)
					If scotdelta > 1 Then
						iDrawScotomCount += 1
						scotmanuell(iDrawScotomCount).X = x
						scotmanuell(iDrawScotomCount).Y = y

					End If
				End If
				DrawPath(frm)

			ElseIf bMoveScotom Then
				' The zoom-scaled position becomes the new centre, and the whole grid is redrawn
				' through DrawAmsler.
				If frm.CheckBox1.Checked Then
					scotoma(scotomaCur, 0) = x
					scotoma(scotomaCur, 1) = y
				Else
					scotoma_Meta(scotomaCur_Meta, 0) = x
					scotoma_Meta(scotomaCur_Meta, 1) = y
				End If
				'Bewegt sich derzeit nicht mit der Maus
				DrawAmsler(frm, frm.PicB1, frm.cbHori.Checked, frm.cbVert.Checked, frm.CheckBox1.Checked,
									 frm.TreeView1, True)
			End If
		ElseIf lWinOs > 10000000 Then
			frm.Form1_MouseMove(sender, e) ' frm.Left <- app crash
		End If

		Exit Sub

L0:
		WriteLog("Form1.PicB1_MouseMove: " & Err.Description, logmode, Err.Number, 0, True)
		Resume Next

	End Sub


	''' <summary>
	''' Draws the outline so far in focol, scaling stored points back up by ZoomFaktorAmsler. The
	''' loop stops before the newest point, so with a count of 3 it draws only the segments 0-1 and
	''' 1-2, and it draws nothing below 2.
	''' </summary>
	Public Sub DrawPath(ByRef frm As Form1)

		WriteLog("Do ModLANLETRA.DrawPath", 1100, 0, 0, True)

		Dim i As Integer = 0
		Dim MyPen As New Drawing.Pen(focol, 2)
		Dim p1, p2 As Point

		For i = 1 To iDrawScotomCount - 1
			p1.X = CInt(scotmanuell(i - 1).X * ZoomFaktorAmsler) : p1.Y = CInt(scotmanuell(i - 1).Y * ZoomFaktorAmsler)
			p2.X = CInt(scotmanuell(i).X * ZoomFaktorAmsler) : p2.Y = CInt(scotmanuell(i).Y * ZoomFaktorAmsler)
			mygraphics.DrawLine(MyPen, p1, p2)
			WriteLog("ModLANLETRA.DrawPath: " & "p" & i - 1 & " = (" & p1.X & "," & p1.Y & ")" & " / " & "p" & i & " = (" & p2.X & "," & p2.Y & ")", 1100, 0, 0, True)
		Next
		frm.PicB1.Refresh()
	End Sub


	''' <summary>
	''' Finishes a gesture. A drawn outline needs a count above 2, which means at least four points.
	''' </summary>
	Public Sub PicB1__MouseUp(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.MouseEventArgs)
		On Error GoTo L0
		WriteLog("Do ModLANLETRA_PicB1_MouseUp from: " & sender.ToString, 1100, 0, 0, True)

		Dim i As Integer = 0
		If e.Button = Windows.Forms.MouseButtons.Left Then
			If iDrawScotomCount > 2 Then
				' Drawing is accepted only when GetMessWert on lblValues returns 0 or PrgMode is
				' 2. Otherwise the outline is dropped and a message is shown.
				If GetMessWert(frm.lblValues.Text, 1) = 0 Or PrgMode = 2 Then
					If bDrawScotom Then

						If frm.CheckBox1.Checked Then
							' A new outline is stored in the first free slot found by
							' GetScotoma1stFree.
							scotomaCur = GetScotoma1stFree(scotoma)
						Else
							scotomaCur_Meta = GetScotoma1stFree(scotoma_Meta)
						End If
						Dim MyPen As New Drawing.Pen(Color.Red, 1)
						For i = 1 To iDrawScotomCount
							mygraphics.DrawLine(MyPen, scotmanuell(i - 1), scotmanuell(i))
						Next
						mygraphics.DrawLine(MyPen, scotmanuell(iDrawScotomCount), scotmanuell(0)) 'Close the loop.

						bDrawScotom = False

						' Five or more points are fitted to an ellipse by calcEllipse. With
						' exactly four points only the centre is set, from the first point.
						If iDrawScotomCount > 3 Then

							If frm.CheckBox1.Checked Then
								calcEllipse(scotoma, scotomaCur)
							Else
								calcEllipse(scotoma_Meta, scotomaCur_Meta)
							End If
						Else
							If Not frm.CheckBox1.Checked Then
								scotoma_Meta(scotomaCur_Meta, 0) = scotmanuell(0).X
								scotoma_Meta(scotomaCur_Meta, 1) = scotmanuell(0).Y
							Else
								scotoma(scotomaCur, 0) = scotmanuell(0).X
								scotoma(scotomaCur, 1) = scotmanuell(0).Y
							End If
						End If

						HasChanged = True
						frm.cmdNull.Enabled = True
					End If

				Else
					bDrawScotom = False

					frm.PicB1.Refresh() 'Puntiform änderung rückgängig

					MsgBox_(mellanoFontMSG, Sh(223), frm, MessageBoxButtons.OK, " ", MessageBoxIcon.Information, 0)
				End If


				If bMoveScotom Then 'Näherung an Grenzwerte.
					' rotateEllipse depends on the outline count left over from earlier strokes,
					' because a move does not add points and, with CheckBox1 checked, MouseDown
					' does not reset the count.
					If iDrawScotomCount > 3 Then

						If frm.CheckBox1.Checked Then
							rotateEllipse(scotoma, scotomaCur)
						Else
							rotateEllipse(scotoma_Meta, scotomaCur_Meta)
						End If

					End If
					HasChanged = True
					bMoveScotom = False

					frm.cmdNull.Enabled = True
				End If

				frm.PicB1.Refresh()
				' With AutoSave on, the save button stays disabled, and otherwise it follows
				' HasChanged.
				If AutoSave = True Then frm.cmdSave.Enabled = False Else frm.cmdSave.Enabled = HasChanged
			End If
			' Moves too short to pass the count check still mark the data as changed and leave
			' move mode here.
			If bMoveScotom Then
				HasChanged = True
				bMoveScotom = False
			End If
		End If
		Exit Sub

L0:
		WriteLog("ModLANLETRA.PicB1_MouseUp: " & Err.Description, logmode, Err.Number, 0, True)
		Resume Next

	End Sub


	''' <summary>
	''' For UserVersion "P" only, fixes the tree view's layout. It redraws the controls if the tree
	''' view lies outside the form, and widens it if it has shrunk to 10 pixels or less (form width
	''' 1000, left 700, padding 10 gives 290).
	''' </summary>
	Public Sub Form1__MouseMove(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.MouseEventArgs)

		On Error GoTo L0
		WriteLog("Do Form1_MouseMove", 1100, 0, 0, True)

		If UserVersion = "P" Then
			If frm.TreeView1.Left > frm.Width Or frm.TreeView1.Top > frm.Height Then frm.redrawControls()
			If frm.TreeView1.Width <= 10 Then frm.TreeView1.Width = frm.Width - frm.TreeView1.Left - winPadding
		End If
		Exit Sub
L0:
		WriteLog("Form1.MouseMove: " & Err.Description, logmode, Err.Number, 0, True)
		Resume Next
	End Sub

	Public Sub Form1__KeyUp(ByRef frm As Form1, sender As Object, e As System.Windows.Forms.KeyEventArgs, mausXY As Point, MsgBoxO As Form)
		Dim mausX As Integer
		Dim mausY As Integer

		Dim isRTB1 As Boolean = False
		Dim isOnForm1 As Boolean = False
		' A RichTextBox sender is detected from its ToString text, ignoring case.
		If InStr(CType(sender, Control).ToString, "Richtextbox", CompareMethod.Text) > 0 Then
			isRTB1 = True
		End If

		If frm.CheckBox1.Checked = True Then
			frm.cbHori.Enabled = False : frm.cbVert.Enabled = False
		Else
			frm.cbHori.Enabled = True : frm.cbVert.Enabled = True
		End If

		' mausXY is in screen coordinates, so the picture box bounds are offset by the form
		' position. Inside them, navigation keys go to CtrlKeyWheel unless Alt or Shift is held,
		' and outside them page and up/down keys are swallowed.
		If FlickerMode = False Then
			mausX = mausXY.X : mausY = mausXY.Y
			' Key mapping: http://www.codeproject.com/KB/cpp/Virtual_Keys.aspx
			If mausX > frm.Left + frm.PicB1.Left And mausX < frm.Left + frm.PicB1.Width + frm.PicB1.Left And
				mausY > frm.Top + frm.PicB1.Top And mausY < frm.Top + frm.PicB1.Height + frm.PicB1.Top Then
				If e.Modifiers = Keys.Menu Or e.Modifiers = Keys.Alt Or e.Modifiers = Keys.ShiftKey Then Exit Sub 'this is to avoid key conflicts
				If e.KeyCode = kPageDown Or e.KeyCode = kPageUp Or e.KeyCode = kRight Or e.KeyCode = kLeft Or e.KeyCode = kUp Or e.KeyCode = kDown Then
					CtrlKeyWheel(frm, e.KeyCode, mausXY, e)
				End If
			Else
				If e.KeyCode = kPageUp Or e.KeyCode = kPageDown Or e.KeyCode = kUp Or e.KeyCode = kDown Then
					e.SuppressKeyPress = True
					e.Handled = True
				End If
			End If
		End If

		' Delete resets the current region in whichever array CheckBox1 selects.
		If e.KeyCode = Keys.Delete Then
			If frm.CheckBox1.Checked Then
				InitScotomaField(frm, scotoma, scotomaCur)
			Else
				InitScotomaField(frm, scotoma_Meta, scotomaCur_Meta)
			End If
		End If

		Dim sc As Integer
		Dim s As String

		Dim startIndex As Integer = 0

		If e.Modifiers = Keys.ControlKey Or e.Modifiers = Keys.Control Then 'do the control key stuff
			If e.KeyCode = Keys.F Then 'search
				s = "" : sc = 0
				searchStr = InputBox("Find: ", "Find", searchStr)
				If isRTB1 Then
					' The search starts after the current selection, limited by the text length
					' via MussLTInt. Without a match from there it is retried from position 0,
					' which wraps around.
					startIndex = MussLTInt(frm.RTB1.SelectionStart + 1, frm.RTB1.TextLength)
					If frm.RTB1.Find(searchStr, startIndex, 0) < 0 Then frm.RTB1.Find(searchStr, 0, 0)
				Else
					' Tree view search continues after the selected node, and a miss shows a
					' not-found message.
					startIndex = GetTViewSelectedIndex(frm.TreeView1) + 1
					If Not FindnSelectNode(frm.TreeView1, searchStr, False, CompareMethod.Text, startIndex, False) Then
						MsgBox_(mellanoFontMSG, """" & searchStr & """" & vbLf & St(12), MsgBoxO, MessageBoxButtons.OK, "", MessageBoxIcon.Information, 0)
					End If
				End If
				Application.DoEvents()
			End If

			If e.KeyCode = Keys.A Then
				If Not frm.CheckBox1.Checked Then
					' Ctrl+A makes the current region cover the whole field, e.g. AFeldDim 20
					' gives centre (10, 10) and size 20 x 20.
					scotoma_Meta(scotomaCur_Meta, 0) = CInt(AFeldDim / 2) : scotoma_Meta(scotomaCur_Meta, 1) = CInt(AFeldDim / 2)
					scotoma_Meta(scotomaCur_Meta, 2) = AFeldDim : scotoma_Meta(scotomaCur_Meta, 3) = AFeldDim
				Else
					scotoma(scotomaCur, 0) = CInt(AFeldDim / 2) : scotoma(scotomaCur, 1) = CInt(AFeldDim / 2)
					scotoma(scotomaCur, 2) = AFeldDim : scotoma(scotomaCur, 3) = AFeldDim
				End If
				frm.PicB1.Refresh()
			End If

			' Values are copied only while the selected record is visible, as decided by
			' isSelPatVisible.
			If e.KeyCode = Keys.C AndAlso isSelPatVisible(frm) Then
				GetValues2Clipboard(frm.TreeView1)
			End If

		End If ' control key

		If e.KeyCode = Keys.F3 Then 'search
			' F3 repeats the last search. It falls back to Text2's text and then to a prompt, and
			' an empty string does nothing.
			If searchStr.Length = 0 And frm.Text2.Text.Length > 0 Then searchStr = frm.Text2.Text
			If searchStr.Length = 0 Then searchStr = InputBox("Find: ", "Find", searchStr)

			If searchStr.Length > 0 Then
				If isRTB1 Then
					startIndex = MussLTInt(frm.RTB1.SelectionStart + 1, frm.RTB1.TextLength)

					If frm.RTB1.Find(searchStr, startIndex, 0) < 0 Then frm.RTB1.Find(searchStr, 0, 0)
				Else
					startIndex = GetTViewSelectedIndex(frm.TreeView1) + 1
					If Not FindnSelectNode(frm.TreeView1, searchStr, False, CompareMethod.Text, startIndex, False) Then
						MsgBox_(mellanoFontMSG, """" & searchStr & """" & vbLf & St(12), MsgBoxO, MessageBoxButtons.OK, "", MessageBoxIcon.Information, 0)
					End If
				End If
				Application.DoEvents()
			End If
		End If

		If e.KeyCode = Keys.Escape Then
			' During a tree view update only escKey is set. Otherwise, unless the tree view is
			' permanently shown, the selection and the name fields are cleared.
			If UpdateTreeviewActive Then
				escKey = True 'Workarround to Populate()
			ElseIf ShowTreeviewPerm = False Then
				frm.TreeView1.SelectedNode = Nothing
				frm.Text2.Text = St(115) '"Select File(s)/Row(s)" 'Einträge ohne Auswahl
				chgCmbPatname(frm, "")
				frm.TreeView1.Refresh()
			End If
		End If

		If FlickerMode Then
			If e.KeyCode = Keys.Next Or e.KeyCode = Keys.Prior Then 'PageUp, PageDown
				If e.KeyCode = Keys.Next Then flickerPointer += 1 Else If e.KeyCode = Keys.Prior Then flickerPointer -= 1
				e.Handled = True
				' Paging wraps around, e.g. with 5 nodes PageDown from 4 gives 0 and PageUp from 0
				' gives 4.
				If flickerPointer < 0 Then flickerPointer = frm.TreeView2.Nodes.Count - 1
				If flickerPointer >= frm.TreeView2.Nodes.Count Then flickerPointer = 0
				frm.ShowFlickerFile()
			End If

		End If
	End Sub


	''' <summary>
	''' Only top-level nodes are coloured: the one whose text equals VisibleNode turns black and all
	''' others turn white.
	''' </summary>
	Public Sub SetTreenodesInvisible(ByRef tv As TreeView, ByVal VisibleNode As String)
		Dim cnt As Integer = 0
		Dim nd As TreeNode
		Dim [nothing] As String = cvtNothingStr(VisibleNode)
		For Each nd In tv.Nodes
			If nd.Text = VisibleNode Then nd.ForeColor = Color.Black Else nd.ForeColor = Color.White
		Next
	End Sub


	''' <summary>
	''' Returns true when the tree view is permanently shown, or when the selected node, its parent
	''' (level 1) or its grandparent (level 2) has cmbSuchtext's text. Deeper nodes never match, and
	''' any exception is logged and gives false.
	''' </summary>
	Public Function isSelPatVisible(ByRef frm As Form1) As Boolean
		Dim retbool As Boolean = False
		Try
			If ShowTreeviewPerm = True Then
				retbool = True : Exit Try
			End If
			If frm.TreeView1.SelectedNode IsNot Nothing Then
				If frm.TreeView1.SelectedNode.Level = 0 AndAlso frm.TreeView1.SelectedNode.Text = frm.cmbSuchtext.Text Then retbool = True
				If frm.TreeView1.SelectedNode.Level = 1 AndAlso frm.TreeView1.SelectedNode.Parent.Text = frm.cmbSuchtext.Text Then retbool = True
				If frm.TreeView1.SelectedNode.Level = 2 AndAlso frm.TreeView1.SelectedNode.Parent.Parent.Text = frm.cmbSuchtext.Text Then retbool = True
			End If
		Catch ex As Exception
			WriteLog("ModLANLETRA.isSelPatVisible: " & ex.StackTrace & vbNewLine & ex.Message, logmode, 0, 0, True)
			retbool = False
		End Try
		Return retbool
	End Function

End Module
