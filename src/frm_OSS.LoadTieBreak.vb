' Switches the online score sheet between heat and tie-break views, writes control screen
' coordinates to a text file in auto-test mode, hides score sheet controls, clears stored race
' results, handles the team identification choice and custom ID edits, and enables or disables the
' heat's bottom buttons. LoadTieBreak sets CurrentlyDisplayedTB and DisplayedUnit before calling
' DumpOssControlsCoordinates, which picks the heat or tie-break dump from DisplayedUnit, so these
' fields must be set first. The team ID handlers and DeleteAllRaceResults change data in M3b.Comp
' and then save the competition file through M3.WriteCompFile.
Option Explicit On
Imports System.ComponentModel
Imports System.IO

Partial Public Class frm_OSS
	Inherits Form

	''' <summary>
	''' xPanel selects tie-break 1 or 2, and the same value indexes pnl_TB, lbl_TB_Status, TB_Status
	''' and cbox_TB_Pos.
	''' </summary>
	Private Sub LoadTieBreak(ByVal xPanel As Integer)

		'- Function ..: LoadTieBreak
		'- Date.......: 08. November 2017
		'- Purpose....: Executes settings in FormLoad to display LDIF data on the form
		'-              this function sets the Tiebreak data visible
		'- Returns....: Nothing

		chbox_UsePP.Visible = False
		chbox_UsePP.Enabled = False

		' Session 0 marks that no session is shown. CurrentlyDisplayedTB is read later by
		' DumpOssControlsCoordinatesTieBreak to pick which tie-break to dump.
		CurrentlyDisplayedSession = 0
		CurrentlyDisplayedTB = xPanel

		' reset all button colors
		For [iS] = 1 To M3b.Comp.NumSessions + M3b.Comp.NumSemiFinals + M3b.Comp.NumFinals
			' Walks regular sessions, then semifinals, then finals as one numbered run, so every
			' session and heat button is reset to not viewed while a tie-break is shown.
			btn_Session([iS]).BackColor = ColorButtonPanelNotViewed
			For iH = 1 To M3b.Comp.OssNumHeats([iS])
				btn_Heat([iS], iH).BackColor = ColorButtonPanelNotViewed
			Next
		Next

		' set colors of Heat/TieBreak Bottons
		Select Case xPanel
			' Only 1 and 2 are handled here; any other xPanel leaves both tie-break button colors
			' unchanged.
			Case 1
				btn_TBsBeforeSemiFinals.BackColor = ColorButtonPanelViewed
				btn_TBsBeforeFinals.BackColor = ColorButtonPanelNotViewed
			Case 2
				btn_TBsBeforeFinals.BackColor = ColorButtonPanelViewed
				btn_TBsBeforeSemiFinals.BackColor = ColorButtonPanelNotViewed
		End Select


		pnl_FormDataInfo.Visible = False

		' The other tie-break panel is hidden only if it exists. The selected panel is made
		' visible again below whether or not TB_Exists is set for it.
		If xPanel = 1 And TB_Exists(1) Then
			pnl_TB(1).Visible = True
		End If
		If xPanel = 1 And TB_Exists(2) Then
			pnl_TB(2).Visible = False
		End If
		If xPanel = 2 And TB_Exists(2) Then
			pnl_TB(2).Visible = True
		End If
		If xPanel = 2 And TB_Exists(1) Then
			pnl_TB(1).Visible = False
		End If

		pnl_TB(xPanel).Visible = True

		' set Status information
		Select Case TB_Status(xPanel)

			' An active tie-break gets an enabled panel with the open color.
			Case M14.TBStatus.Active
				lbl_TB_Status(xPanel).Text = "Open"
				lbl_TB_Status(xPanel).ForeColor = Color.Green
				pnl_TB(xPanel).Enabled = True
				pnl_TB(xPanel).BackColor = ColorPanelOpen

			' A closed tie-break disables each position combo box one group at a time and does not
			' change the panel's Enabled state. A status other than Active or Closed leaves the
			' label and colors as they were.
			Case M14.TBStatus.Closed
				lbl_TB_Status(xPanel).Text = "Closed"
				lbl_TB_Status(xPanel).ForeColor = Color.Red
				For iGroup = 1 To TB_NumGroups(xPanel)
					For iG_TPI_Pos = 1 To TB_NumTPIinGroups(xPanel, iGroup)
						cbox_TB_Pos(xPanel, iGroup, iG_TPI_Pos).Enabled = False
					Next
				Next
				pnl_TB(xPanel).BackColor = ColorPanelClosed

		End Select

		' The heat open, close and sort buttons are hidden in the tie-break view, and the test
		' close buttons are disabled.
		btn_OpenHeat.Visible = False
		btn_CloseHeat.Visible = False
		btn_SortHeat.Visible = False
		xbtn_TestCloseHeat(1).Enabled = False
		xbtn_TestCloseHeat(2).Enabled = False
		' set position and visibility of form buttons (here: move to the buttom)

		RePositionTBPanel(xPanel)

		' Must be set before the dump call, because DumpOssControlsCoordinates chooses the heat or
		' tie-break layout from this value.
		DisplayedUnit = "TieBreak"
		Call DumpOssControlsCoordinates()

	End Sub

	Private Sub DumpOssControlsCoordinates()

		' Only "Heat" and "TieBreak" are valid. Any other value shows a message box and writes
		' nothing.
		Select Case DisplayedUnit

			Case "Heat"
				DumpOssControlsCoordinatesHeat()

			Case "TieBreak"
				DumpOssControlsCoordinatesTieBreak()

			Case Else
				MsgBox("Invalid DisplayedUnit = " & DisplayedUnit)

		End Select

	End Sub

	''' <summary>
	''' Runs only in auto-test mode. For each line of the displayed heat, it writes the screen
	''' position of the center of the penalty-point text box and of the TBeF combo box. A new
	''' StreamWriter on the same path replaces the file on each call.
	''' </summary>
	Private Sub DumpOssControlsCoordinatesHeat()

		If M12.tpAutoTest = False Then
			Return
		End If

		Dim pt As Point
		Dim sP0 As String
		Dim X() As Integer
		Dim Y() As Integer

		' Sized to the line count so that indexes 1 to N match the control arrays; index 0 stays
		' unused.
		ReDim X(M3b.Comp.OssNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat))
		ReDim Y(M3b.Comp.OssNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat))

		Using outfile As StreamWriter = New StreamWriter("D:\AutoTestTemp\ControlCoordinatesFormOSS.txt")

			outfile.WriteLine("This file holds the current Coordinates for TextBoxes and ComboBoxes located in the OSS (the Online Score Sheet)")
			outfile.WriteLine()
			outfile.WriteLine("Name of the Control                                                   X         Y")
			outfile.WriteLine()

			outfile.WriteLine("********** Coordinates for Penalty Points")

			For i = 1 To M3b.Comp.OssNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
				' Half the width and height gives the control's center in its own coordinates, and
				' PointToScreen turns that into screen pixels. The Double result is rounded when
				' stored in the Integer field, so a width of 75 gives 37.5, which is stored as 38.
				pt.X = tbox_PP(i).Width / 2
				pt.Y = tbox_PP(i).Height / 2
				X(i) = tbox_PP(i).PointToScreen(pt).X
				Y(i) = tbox_PP(i).PointToScreen(pt).Y
				' Fixed columns: the name is padded to 70 characters and X to 10, so Y always
				' starts at column 81. For example, "tbox_PP(3)" gets 60 spaces, X "512" gets 7
				' spaces, and then Y follows. Strings.Left cuts off any name longer than 70.
				sP0 = ("tbox_PP(" & i & ")").PadRight(70, " "c)
				sP0 = Strings.Left(sP0, 70) & CStr(X(i)).PadRight(10, " ")
				sP0 = Strings.Left(sP0, 80) & CStr(Y(i))
				outfile.WriteLine(sP0)
			Next

			outfile.WriteLine()

			outfile.WriteLine("********** Coordinates for TBeF")

			For i = 1 To M3b.Comp.OssNumLines(CurrentlyDisplayedSession, CurrentlyDisplayedHeat)
				pt.X = cbox_TBeF(i).Width / 2
				pt.Y = cbox_TBeF(i).Height / 2
				X(i) = cbox_TBeF(i).PointToScreen(pt).X
				Y(i) = cbox_TBeF(i).PointToScreen(pt).Y
				sP0 = ("cbox_TBeF(" & i & ")").PadRight(70, " "c)
				sP0 = Strings.Left(sP0, 70) & CStr(X(i)).PadRight(10, " ")
				sP0 = Strings.Left(sP0, 80) & CStr(Y(i))
				outfile.WriteLine(sP0)
			Next

			outfile.WriteLine()

		End Using

	End Sub

	''' <summary>
	''' Runs only in auto-test mode. It walks every group and position slot of the displayed
	''' tie-break's combo boxes and skips slots that hold Nothing, so sparse groups are handled. The
	''' written names leave out the tie-break number.
	''' </summary>
	Private Sub DumpOssControlsCoordinatesTieBreak()

		If M12.tpAutoTest = False Then
			Return
		End If

		' The dimension index is zero-based, so 1 is the group dimension and 2 is the position
		' dimension of cbox_TB_Pos. The first dimension is the tie-break number.
		Dim Upper1 As Integer = cbox_TB_Pos.GetUpperBound(1)
		Dim Upper2 As Integer = cbox_TB_Pos.GetUpperBound(2)

		Using outfile As StreamWriter = New StreamWriter("D:\AutoTestTemp\ControlCoordinatesFormOSS.txt")

			Dim pt As Point
			Dim sP0 As String
			Dim xCur As Integer
			Dim X(Upper2) As Integer
			Dim yCur As Integer
			Dim Y(Upper2) As Integer

			If CurrentlyDisplayedTB = 1 Then

				' The heading is written only when the first combo box of group 1 exists, but
				' later entries are still written without a heading.
				If cbox_TB_Pos(1, 1, 1) IsNot Nothing Then

					outfile.WriteLine("********** Coordinates for TB 1")

				End If

				For iG = 1 To Upper1
					For iA = 1 To Upper2
						If cbox_TB_Pos(1, iG, iA) IsNot Nothing Then
							pt.X = cbox_TB_Pos(1, iG, iA).Width / 2
							pt.Y = cbox_TB_Pos(1, iG, iA).Height / 2
							X(iA) = cbox_TB_Pos(1, iG, iA).PointToScreen(pt).X
							Y(iA) = cbox_TB_Pos(1, iG, iA).PointToScreen(pt).Y

							sP0 = ("cbox_TB_Pos(" & iG & "," & iA & ")").PadRight(70, " "c)
							sP0 = Strings.Left(sP0, 70) & CStr(X(iA)).PadRight(10, " ")
							sP0 = Strings.Left(sP0, 80) & CStr(Y(iA))
							outfile.WriteLine(sP0)
						End If
					Next
					' After a group's combo boxes, that group's OK button is written under the
					' name "btn_TieBreakOK(iG)".
					If btn_TieBreakOK2(1, iG) IsNot Nothing Then
						pt.X = btn_TieBreakOK2(1, iG).Width / 2
						pt.Y = btn_TieBreakOK2(1, iG).Height / 2
						xCur = btn_TieBreakOK2(1, iG).PointToScreen(pt).X
						yCur = btn_TieBreakOK2(1, iG).PointToScreen(pt).Y

						sP0 = ("btn_TieBreakOK(" & iG & ")").PadRight(70, " "c)
						sP0 = Strings.Left(sP0, 70) & CStr(xCur).PadRight(10, " ")
						sP0 = Strings.Left(sP0, 80) & CStr(yCur)
						outfile.WriteLine(sP0)
					End If
				Next iG

				outfile.WriteLine()

			End If

			' Same layout for tie-break 2. If CurrentlyDisplayedTB is neither 1 nor 2, the file is
			' still created but left empty.
			If CurrentlyDisplayedTB = 2 Then

				If cbox_TB_Pos(2, 1, 1) IsNot Nothing Then

					outfile.WriteLine("********** Coordinates for TB 2")

				End If

				For iG = 1 To Upper1
					For iA = 1 To Upper2
						If cbox_TB_Pos(2, iG, iA) IsNot Nothing Then
							pt.X = cbox_TB_Pos(2, iG, iA).Width / 2
							pt.Y = cbox_TB_Pos(2, iG, iA).Height / 2
							X(iA) = cbox_TB_Pos(2, iG, iA).PointToScreen(pt).X
							Y(iA) = cbox_TB_Pos(2, iG, iA).PointToScreen(pt).Y

							sP0 = ("cbox_TB_Pos(" & iG & "," & iA & ")").PadRight(70, " "c)
							sP0 = Strings.Left(sP0, 70) & CStr(X(iA)).PadRight(10, " ")
							sP0 = Strings.Left(sP0, 80) & CStr(Y(iA))
							outfile.WriteLine(sP0)
						End If
					Next

					If btn_TieBreakOK2(2, iG) IsNot Nothing Then
						pt.X = btn_TieBreakOK2(2, iG).Width / 2
						pt.Y = btn_TieBreakOK2(2, iG).Height / 2
						xCur = btn_TieBreakOK2(2, iG).PointToScreen(pt).X
						yCur = btn_TieBreakOK2(2, iG).PointToScreen(pt).Y

						sP0 = ("btn_TieBreakOK(" & iG & ")").PadRight(70, " "c)
						sP0 = Strings.Left(sP0, 70) & CStr(xCur).PadRight(10, " ")
						sP0 = Strings.Left(sP0, 80) & CStr(yCur)
						outfile.WriteLine(sP0)

					End If
				Next

				outfile.WriteLine()

			End If

		End Using

	End Sub

	''' <summary>
	''' Hides the per-line controls for every prepared line and the per-race controls for every
	''' prepared race, so a later view starts with nothing from the score sheet showing.
	''' </summary>
	Private Sub MakeOSSInvisible()

		For i = 1 To PreparedOSSLines
			lbl_HS.Visible = False
			lbl_HeatHeading1.Visible = False
			lbl_HeatHeading2.Visible = False
			pnl_TeamID(1).Visible = False
			tbox_TeamID1(i).Visible = False
			tbox_TeamID2(i).Visible = False
			tbox_TeamHCN1(i).Visible = False
			tbox_TeamHCo1(i).Visible = False
			tbox_TeamHCN2(i).Visible = False
			tbox_TeamHCo2(i).Visible = False
			tbox_TRRE(i).Visible = False
			tbox_PP(i).Visible = False
			tbox_Totals(i).Visible = False
			tbox_CF(i).Visible = False
			tbox_GT(i).Visible = False
			cbox_TBeF(i).Visible = False
			lbl_TBeF(i).Visible = False
			tbox_Pos(i).Visible = False
		Next

		' Result text boxes are indexed by race and then line, and each race also has its own
		' close button.
		For iR = 1 To PreparedOSSRaces
			For i = 1 To PreparedOSSLines
				tbox_RRE(iR, i).Visible = False
				tbox_RRS(iR, i).Visible = False
			Next
			btn_CloseRace(iR).Visible = False
		Next

		btn_CloseTotals.Visible = False

		xbtn_ViewResults(1).Visible = False
		xbtn_ViewResults(2).Visible = False
		xbtn_TestFill1Race(1).Visible = False
		xbtn_TestFill1Race(2).Visible = False
		xbtn_TestFillAllRaces(1).Visible = False
		xbtn_TestFillAllRaces(2).Visible = False

		xbtn_TestCloseHeat(1).Visible = False
		xbtn_TestCloseHeat(2).Visible = False

	End Sub

	''' <summary>
	''' Clears every race result, penalty point, total, CF, GT and position in all sessions. It
	''' resets heat status so that only session 1, heat 1 is active and every other heat is not yet
	''' opened. Then it saves the competition file once.
	''' </summary>
	Private Sub DeleteAllRaceResults()

		For [iS] = 1 To TotNumSessions
			For iH = 1 To M3b.Comp.OssNumHeats([iS])

				For iL = 1 To M3b.Comp.OssNumLines([iS], iH)
					For iR = 1 To M3b.Comp.OsxNumRaces([iS], iH)
						M3b.Comp.OssRRE([iS], iH, iR, iL) = ""
						M3b.Comp.OssRRS([iS], iH, iR, iL) = ""
					Next

					' The status is set inside the line loop, so a heat with zero lines keeps its
					' previous status.
					If [iS] = 1 And iH = 1 Then
						M3b.Comp.OssHS([iS], iH) = M14.HeatStatus.Active
					Else
						M3b.Comp.OssHS([iS], iH) = M14.HeatStatus.NotOpenedYet
					End If

					' Penalty points are cleared only for heats that use them; other heats keep
					' whatever is stored.
					If M3b.Comp.OssUsePP([iS], iH) = True Then
						M3b.Comp.OssPP([iS], iH, iL) = ""
					End If
					M3b.Comp.OssTotal([iS], iH, iL) = ""
					M3b.Comp.OssCF([iS], iH, iL) = ""
					M3b.Comp.OssGT([iS], iH, iL) = ""
					M3b.Comp.OssPos([iS], iH, iL) = ""
				Next iL

			Next iH
		Next [iS]
		M3.WriteCompFile(M12.sp_CompFileName)

	End Sub

	''' <summary>
	''' A radio button change also fires for the button that becomes unchecked. The Checked test
	''' lets only the newly selected button act, and hidden buttons are ignored.
	''' </summary>
	Private Sub Handler_xrbtn_TeamID_Click(sender As Object, e As EventArgs)

		' xrbtn_TeamID adresses rbtn_TeamID1, rbtn_TeamID2, rbtn_TeamID3, rbtn_TeamID4

		If CType(sender, RadioButton).Checked = False Then
			Exit Sub
		End If
		If CType(sender, RadioButton).Visible = False Then
			Exit Sub
		End If

		Dim Session, Heat As Integer

		Session = CurrentlyDisplayedSession
		Heat = CurrentlyDisplayedHeat

		' The radio button's Name is converted with CInt, so it must hold just the ID type number
		' 1 to 4.
		M3b.Comp.OSSTPIIDType = CInt(CType(sender, RadioButton).Name)

		SetTPIID(Session, Heat, M3b.Comp.OSSTPIIDType)

		M3.WriteCompFile(M12.sp_CompFileName)

	End Sub

	''' <summary>
	''' Fills the team identification column of each line of heat H in session S. Type 1 shows unit
	''' names by draw position, 2 shows riding colors, 3 shows hat color names and color swatches,
	''' and 4 shows editable custom IDs. The label text comes from M15 and depends on the
	''' competition type for type 1.
	''' </summary>
	Private Sub SetTPIID(ByVal S As Integer, ByVal H As Integer,
						 ByVal IDType As Integer)

		Select Case IDType

			Case 1

				Select Case M3b.Comp.Type
					Case "Ind"
						lbl_TeamID(1).Text = M15.txtF05T340
					Case "Pair"
						lbl_TeamID(1).Text = M15.txtF05T341
					Case "Team"
						lbl_TeamID(1).Text = M15.txtF05T342
					Case Else
						MsgBox("Error in SetTPIID")
				End Select

				For i = 1 To M3b.Comp.OssNumLines(S, H)
					' The ID text boxes and hat color boxes are brought to the front so that the
					' chosen kind of ID is the one on top.
					tbox_TeamID1(i).BringToFront()
					tbox_TeamID2(i).BringToFront()
					tbox_TeamID1(i).Text = M3b.Comp.UnitName(M3b.Comp.OssDraw(S, H, i))
					tbox_TeamID2(i).Text = M3b.Comp.UnitName(M3b.Comp.OssDraw(S, H, i))
					' Types 1 and 2 are computed from competition data, so they are read-only and
					' skipped by Tab. Type 4 below is editable and reachable by Tab.
					tbox_TeamID1(i).ReadOnly = True
					tbox_TeamID2(i).ReadOnly = True
					tbox_TeamID1(i).TabStop = False
					tbox_TeamID2(i).TabStop = False
				Next

			Case 2

				lbl_TeamID(1).Text = M15.txtF05T343
				For i = 1 To M3b.Comp.OssNumLines(S, H)
					tbox_TeamID1(i).BringToFront()
					tbox_TeamID2(i).BringToFront()
					tbox_TeamID1(i).Text = M3b.Comp.OssRidingColor(S, H, i)
					tbox_TeamID2(i).Text = M3b.Comp.OssRidingColor(S, H, i)
					tbox_TeamID1(i).ReadOnly = True
					tbox_TeamID2(i).ReadOnly = True
					tbox_TeamID1(i).TabStop = False
					tbox_TeamID2(i).TabStop = False
				Next

			Case 3

				lbl_TeamID(1).Text = M15.txtF05T344
				For i = 1 To M3b.Comp.OssNumLines(S, H)
					' Type 3 changes only which boxes are on top, their text and their colors.
					' ReadOnly and TabStop keep their earlier settings.
					tbox_TeamHCN1(i).BringToFront()
					tbox_TeamHCN2(i).BringToFront()
					tbox_TeamHCo1(i).BringToFront()
					tbox_TeamHCo2(i).BringToFront()
					tbox_TeamHCN1(i).Text = M3b.Comp.OSSTPIHatColName(i)
					tbox_TeamHCN2(i).Text = M3b.Comp.OSSTPIHatColName(i)
					tbox_TeamHCo1(i).BackColor = M3b.Comp.OSSTPIHatColor(i)
					tbox_TeamHCo2(i).BackColor = M3b.Comp.OSSTPIHatColor(i)
				Next

			Case 4

				lbl_TeamID(1).Text = M15.txtF05T345

				For i = 1 To M3b.Comp.OssNumLines(S, H)
					tbox_TeamID1(i).BringToFront()
					tbox_TeamID2(i).BringToFront()
					tbox_TeamID1(i).Text = M3b.Comp.OSSTPICustomID(i)
					tbox_TeamID2(i).Text = M3b.Comp.OSSTPICustomID(i)
					tbox_TeamID1(i).ReadOnly = False
					tbox_TeamID2(i).ReadOnly = False
					tbox_TeamID1(i).TabStop = True
					tbox_TeamID2(i).TabStop = True
				Next

		End Select

		' Keeps the radio buttons in line with IDType when this is called from outside the click
		' handler.
		If IDType = 1 Then rbtn_TeamID1(1).Checked = True
		If IDType = 2 Then rbtn_TeamID2(1).Checked = True
		If IDType = 3 Then rbtn_TeamID3(1).Checked = True
		If IDType = 4 Then rbtn_TeamID4(1).Checked = True

		PosFirstFree()

	End Sub

	''' <summary>
	''' Mirrors a typed custom ID between the two text boxes of a line, stores it in the competition
	''' data and saves the file.
	''' </summary>
	Private Sub Handler_xtbox_TeamID_TextChanged(sender As Object, e As EventArgs)


		' Text of ID (custom ID, MCN+MRNo, CID) changed, update it in all text boxes

		If sender.focused = False Then
			Exit Sub
		End If
		Dim [aS] As String = sender.name
		Dim A() As String
		Dim xLine As Integer
		Dim xIndex As Integer

		' The sender's Name is "index.line". For example, "2.5" gives xIndex 2 and xLine 5, so
		' tbox_TeamID2(5) is copied into tbox_TeamID1(5).
		A = [aS].Split(".")

		xIndex = A(0)
		xLine = A(1)

		Select Case xIndex

			Case 1
				tbox_TeamID2(xLine).Text = tbox_TeamID1(xLine).Text
			Case 2
				tbox_TeamID1(xLine).Text = tbox_TeamID2(xLine).Text

		End Select

		' After the copy both boxes hold the same text, so reading box 1 is correct for either
		' source.
		M3b.Comp.OSSTPICustomID(xLine) = tbox_TeamID1(xLine).Text
		M3b.Comp.OSSTPICustomIDUsed = True
		RegistrateUserInput()
		M3.WriteCompFile(M12.sp_CompFileName)


	End Sub

	''' <summary>
	''' Enables or disables the view, test-fill and test-close buttons from how many lines of each
	''' race hold a result. A value of "" or "." counts as empty.
	''' </summary>
	Private Sub AdjustHeatBottomButtons(ByVal S As Integer, ByVal H As Integer)

		' xbtn_TestFill1Race
		' xbtn_TestFillAllRace
		' xbtn_TestCloseHeat    New
		' xbtn_ViewResults 

		Dim Buttons As Boolean
		Dim AllRacesOpen As Boolean
		Dim Button0_RRE_Used As Boolean
		Dim LastRaceOpen As Boolean
		Dim SomeRacesOpen As Boolean
		Dim b0_TBeFVisible As Boolean
		Dim dummy1 As Boolean
		Dim dummy2 As Boolean

		AllRacesOpen = False
		SomeRacesOpen = False
		Buttons = False

		' The TBeF visibility flag is fetched only for the last overall session. Otherwise it
		' stays False, and it is read only under that same condition below.
		If M3b.Comp.isLastOverallSession(S) Then
			Call GetTBeFInfo(S, H, dummy1, dummy2, b0_TBeFVisible)
		End If
		' b0_TBeFVisible: if no results can be set, result of TBeF can't be displayed and taken into account


		Dim rrA() As Integer
		ReDim rrA(M3b.Comp.OsxNumRaces(S, H))
		' get # of result line empty, full, undefined

		For iR = 1 To M3b.Comp.OsxNumRaces(S, H)

			' rrA(iR) counts the filled lines of race iR. For example, with 4 lines and 3 races,
			' counts of (4,4,4) set AllRacesOpen, (4,2,0) set SomeRacesOpen, and (0,0,0) set
			' Button0_RRE_Used.
			rrA(iR) = 0
			For iL = 1 To M3b.Comp.OssNumLines(S, H)
				If M3b.Comp.OssRRE(S, H, iR, iL) <> "" And M3b.Comp.OssRRE(S, H, iR, iL) <> "." Then
					rrA(iR) = rrA(iR) + 1
				End If
			Next

		Next

		' rrA(iR): # of full result lines
		'          = number of lines: there is a result, Lines are either full or empty
		'          > 0, < OssNumLines: mixed full and Empty
		'          = 0: all results empty 

		' determine if buttons are down (= False) or not (= True)
		For iR = 1 To M3b.Comp.OsxNumRaces(S, H)

			' AllRacesOpen depends only on the last race being full. With counts (4,4,0), no flag
			' is set and the code takes the "neither" branch below with results viewable.
			If rrA(iR) = M3b.Comp.OssNumLines(S, H) Then
				If iR = M3b.Comp.OsxNumRaces(S, H) Then
					AllRacesOpen = True
				Else
					'pass
				End If
			ElseIf rrA(iR) > 0 And rrA(iR) < M3b.Comp.OssNumLines(S, H) Then
				SomeRacesOpen = True
			ElseIf rrA(iR) = 0 And iR = 1 Then
				Button0_RRE_Used = True
			End If
		Next

		' In auto-test mode, a message box reports any pair of flags that the classification
		' should never set together.
		If M12.tpAutoTest = True Then
			' test for impossible combinations
			If Button0_RRE_Used And SomeRacesOpen Then
				MsgBox("Internal ERROR 1 in AdjustHeatBottomButtons", MsgBoxStyle.Critical, "Internal ERROR")
			End If
			If Button0_RRE_Used And AllRacesOpen Then
				MsgBox("Internal ERROR 2 in AdjustHeatBottomButtons", MsgBoxStyle.Critical, "Internal ERROR")
			End If
			If SomeRacesOpen And AllRacesOpen Then
				MsgBox("Internal ERROR 3 in AdjustHeatBottomButtons", MsgBoxStyle.Critical, "Internal ERROR")
			End If
		End If

		' now ajust buttons

		If SomeRacesOpen Then
			' some races, but not all
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(1).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(2).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(1).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(2).Enabled = True
			End If

			xbtn_ViewResults(1).Enabled = False
			xbtn_ViewResults(2).Enabled = False

			xbtn_TestCloseHeat(1).Enabled = False
			xbtn_TestCloseHeat(2).Enabled = False

			btn_SortHeat.Enabled = False

		End If

		If AllRacesOpen = False And SomeRacesOpen = False Then
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(1).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(2).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(1).Enabled = True
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(2).Enabled = True
			End If

			' Results can be viewed only when race 1 has at least one filled line.
			If Button0_RRE_Used Then
				xbtn_ViewResults(1).Enabled = False
			Else
				xbtn_ViewResults(1).Enabled = True
			End If
			If Button0_RRE_Used Then
				xbtn_ViewResults(2).Enabled = False
			Else
				xbtn_ViewResults(2).Enabled = True
			End If

			xbtn_TestCloseHeat(1).Enabled = False
			xbtn_TestCloseHeat(2).Enabled = False

			btn_SortHeat.Enabled = False
		End If

		If AllRacesOpen Then
			' all races open
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(1).Enabled = False
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFill1Race(2).Enabled = False
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(1).Enabled = False
			End If
			If M3b.Comp.OSSTestMode Then
				xbtn_TestFillAllRaces(2).Enabled = False
			End If

			xbtn_ViewResults(1).Enabled = True
			xbtn_ViewResults(2).Enabled = True

			' The close buttons are disabled when OpenRaceNum2 returns the number of races for
			' this heat, and enabled otherwise.
			If OpenRaceNum2(S, H) = M3b.Comp.OsxNumRaces(S, H) Then
				xbtn_TestCloseHeat(1).Enabled = False
				xbtn_TestCloseHeat(2).Enabled = False
			Else
				xbtn_TestCloseHeat(1).Enabled = True
				xbtn_TestCloseHeat(2).Enabled = True
			End If
			' In the last overall session, a heat with TBeF whose TBeF result cannot be shown also
			' gets its close buttons disabled.
			If M3b.Comp.isLastOverallSession(S) Then
				If M3b.Comp.TBeF(H) Then
					If b0_TBeFVisible = False Then
						xbtn_TestCloseHeat(1).Enabled = False
						xbtn_TestCloseHeat(2).Enabled = False
					End If
				End If
			End If

			' The sort button ends disabled in each of the three branches.
			btn_SortHeat.Enabled = False

		End If

	End Sub

	''' <summary>
	''' Version for the totals screen. It checks each line's OssTRRE for "" or ".". In both outcomes
	''' btn_SortHeat ends visible and disabled, and every test and view-results button is hidden.
	''' </summary>
	Private Sub AdjustHeatBottomButtonsTO(ByVal S As Integer, ByVal H As Integer)

		' Moves Buttons to the TotalsOption screen

		Dim AllResultsAvailable As Boolean
		Dim b0_TBeFVisible As Boolean
		Dim dummy1 As Boolean
		Dim dummy2 As Boolean

		AllResultsAvailable = True

		If M3b.Comp.isLastOverallSession(S) Then
			Call GetTBeFInfo(S, H, dummy1, dummy2, b0_TBeFVisible)
		End If
		' b0_TBeFVisible: if no results can be set, result of TBeF can't be displayed and taken into account

		'  bring btn_SortHeat to life (others are not on screen here)

		Dim iFC As Integer  ' iFC: returned id of first line empty

		iFC = 0

		For iL = 1 To M3b.Comp.OssNumLines(S, H)
			If M3b.Comp.OssTRRE(S, H, iL) = "" Or M3b.Comp.OssTRRE(S, H, iL) = "." Then
				AllResultsAvailable = False
			End If
		Next

		If AllResultsAvailable = False Then
			' pass
			btn_SortHeat.Visible = True
			btn_SortHeat.Enabled = False
			'pass
		End If

		If AllResultsAvailable Then
			If OpenRaceNum2(S, H) <> 1 Then
				' pass
			End If

			If M3b.Comp.isLastOverallSession(S) Then
				If M3b.Comp.TBeF(H) Then
					If b0_TBeFVisible = False Then
						' pass
					End If
				End If
			End If

			btn_SortHeat.Visible = True
			btn_SortHeat.Enabled = False
			'pass
		End If

		xbtn_TestFill1Race(1).Visible = False
		xbtn_TestFill1Race(2).Visible = False
		xbtn_TestFillAllRaces(1).Visible = False
		xbtn_TestFillAllRaces(2).Visible = False

		xbtn_TestCloseHeat(1).Visible = False
		xbtn_TestCloseHeat(2).Visible = False

		xbtn_ViewResults(1).Visible = False
		xbtn_ViewResults(2).Visible = False

	End Sub

End Class
