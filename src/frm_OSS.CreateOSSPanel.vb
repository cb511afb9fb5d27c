' Builds the OSS scoring grid at run time inside pnl_FormDataInfo. It creates heading labels, a
' team-choice panel, team ID and hat-colour boxes for two sides, an input and a sum box per race
' and line, and the per-line PP, total, CF, GT, TBeF and position columns, followed by close and
' test buttons. Every control array is re-dimensioned first and then filled from index 1 to
' PreparedOSSLines rows and PreparedOSSRaces race columns, so index 0 stays free. Positions come
' from the form-level X, Y and Z spacing values, and each added control increments NumCtrls and
' takes CtrlInitialVisibleState. Option Strict Off lets the Double widths below and the Integer
' names convert implicitly.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class frm_OSS
	Inherits Form

	Private Sub CreateOSSPanel()
		
		' ReDim without Preserve gives fresh arrays of Nothing; an upper bound of 2 yields indexes
		' 0 to 2, of which only 1 and 2 are used below, and pnl_TeamID, lbl_TeamID and the four
		' radio arrays get only element 1 filled.
		ReDim pnl_TeamID(2)
		ReDim lbl_TeamID(2)
		ReDim rbtn_TeamID1(2)
		ReDim rbtn_TeamID2(2)
		ReDim rbtn_TeamID3(2)
		ReDim rbtn_TeamID4(2)
		ReDim tbox_TeamID1(PreparedOSSLines)
		ReDim tbox_TeamID2(PreparedOSSLines)
		ReDim tbox_TeamHCN1(PreparedOSSLines)
		ReDim tbox_TeamHCo1(PreparedOSSLines)
		ReDim tbox_TeamHCN2(PreparedOSSLines)
		ReDim tbox_TeamHCo2(PreparedOSSLines)
		' Race-by-line arrays are indexed (race, line), both from 1, matching the Name "race.line"
		' given to each input box.
		ReDim tbox_RRE(PreparedOSSRaces, PreparedOSSLines)
		ReDim tbox_TRRE(PreparedOSSLines)
		ReDim tbox_RRS(PreparedOSSRaces, PreparedOSSLines)
		ReDim tbox_PP(PreparedOSSLines)
		ReDim tbox_Totals(PreparedOSSLines)
		ReDim tbox_CF(PreparedOSSLines)
		ReDim tbox_GT(PreparedOSSLines)
		ReDim cbox_TBeF(PreparedOSSLines)
		ReDim lbl_TBeF(PreparedOSSLines)
		ReDim tbox_Pos(PreparedOSSLines)
		ReDim btn_CloseRace(PreparedOSSRaces)
		ReDim xbtn_ViewResults(2)
		ReDim xbtn_TestFill1Race(2)
		ReDim xbtn_TestFillAllRaces(2)
		ReDim xbtn_TestCloseHeat(2)

		' HLP walks races or lines in the outer loops, SLN walks lines; WID holds the race input
		' box width.
		Dim HLP, SLN, XCL, WID As Integer
		Dim LWC, LW1, LW2 As Double
		Dim XCLT, YCLT As Integer
		Dim HH, SH, ISH, PIN, HQH As Integer
		
		' The panel is the parent of every control built here, so its back colour shows through
		' all gaps of the grid.
		pnl_FormDataInfo.BackColor = spFormDataDataBackColour		

		lbl_HeatHeading1 = New Label
			With lbl_HeatHeading1
				.Location = New Point(X1, Y1)
				.Text = "Session 2, Heat 1"
				.AutoSize = True
				.Font = New Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)
			End With
			pnl_FormDataInfo.Controls.Add(lbl_HeatHeading1)
			' NumCtrls is bumped once per Controls.Add, including controls nested inside
			' pnl_TeamID(1), so it counts every control created by this method.
			NumCtrls = NumCtrls + 1
			lbl_HeatHeading1.Visible = CtrlInitialVisibleState

		lbl_HeatHeading2 = New Label
			With lbl_HeatHeading2
				' Right-aligns the second heading with the same X1 margin the first has on the
				' left; it reads the first label's width, so lbl_HeatHeading1 must already carry
				' its text and font, and both share them, so both widths match.
				.Location = New Point((pnl_FormDataInfo.Width - FindLabelWidth(lbl_HeatHeading1)) - X1, Y1)
				.Text = lbl_HeatHeading1.Text
				.AutoSize = True
				.Font = New Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)
			End With
			pnl_FormDataInfo.Controls.Add(lbl_HeatHeading2)
			NumCtrls = NumCtrls + 1
			lbl_HeatHeading2.Visible = CtrlInitialVisibleState

		' The team-choice panel sits at fixed Y 60 and is X3 wide, the same width as a team ID
		' box.
		pnl_TeamID(1) = New Panel
			With pnl_TeamID(1)
				.Location = New Point(X1, 60)
				.BackColor = Color.Beige
				.Size = New Size(X3, 50)
			End With
			pnl_FormDataInfo.Controls.Add(pnl_TeamID(1))
			NumCtrls = NumCtrls + 1
			' Only the panel gets CtrlInitialVisibleState; its label and radio buttons keep their
			' default visibility and show or hide with it.
			pnl_TeamID(1).Visible = CtrlInitialVisibleState

			lbl_TeamID(1) = New Label
			With lbl_TeamID(1)
				.Location = New Point(10, 5)
				.AutoSize = True
				.Font = New Font("Arial", 11, FontStyle.Bold Or FontStyle.Italic)
			End With
			pnl_TeamID(1).Controls.Add(lbl_TeamID(1))
			NumCtrls = NumCtrls + 1

			' The four radio buttons sit 40 pixels apart at X 10, 50, 90 and 130, all wired to one
			' Click handler; their Names "1" to "4" are the only value set here that tells them
			' apart.
			rbtn_TeamID1(1) = New RadioButton
			With rbtn_TeamID1(1)
				.Location = New Point(10, 30)
				.AutoSize = True
				.Name = "1"
			End With
			AddHandler rbtn_TeamID1(1).Click, AddressOf Handler_xrbtn_TeamID_Click
			pnl_TeamID(1).Controls.Add(rbtn_TeamID1(1))
			NumCtrls = NumCtrls + 1

			rbtn_TeamID2(1) = New RadioButton
			With rbtn_TeamID2(1)
				.Location = New Point(50, 30)
				.AutoSize = True
				.Name = "2"
			End With
			AddHandler rbtn_TeamID2(1).Click, AddressOf Handler_xrbtn_TeamID_Click
			pnl_TeamID(1).Controls.Add(rbtn_TeamID2(1))
			NumCtrls = NumCtrls + 1

			rbtn_TeamID3(1) = New RadioButton
			With rbtn_TeamID3(1)
				.Location = New Point(90, 30)
				.AutoSize = True
				.Name = "3"
			End With
			AddHandler rbtn_TeamID3(1).Click, AddressOf Handler_xrbtn_TeamID_Click
			pnl_TeamID(1).Controls.Add(rbtn_TeamID3(1))
			NumCtrls = NumCtrls + 1

			rbtn_TeamID4(1) = New RadioButton
			With rbtn_TeamID4(1)
				.Location = New Point(130, 30)
				.AutoSize = True
				.Name = "4"
			End With
			AddHandler rbtn_TeamID4(1).Click, AddressOf Handler_xrbtn_TeamID_Click
			pnl_TeamID(1).Controls.Add(rbtn_TeamID4(1))
			NumCtrls = NumCtrls + 1

		' No text is set here, only a red bold italic style 400 pixels right of the left heading.
		lbl_HS = New Label
			With lbl_HS
				.Location = New Point(X1 + 400, Y1)
				.Font = New Font("Arial", Z1, FontStyle.Bold Or FontStyle.Italic)
				.AutoSize = True
				.ForeColor = Color.Red
				.BackColor = Color.Transparent
			End With
			pnl_FormDataInfo.Controls.Add(lbl_HS)
			NumCtrls = NumCtrls + 1
			lbl_HS.Visible = CtrlInitialVisibleState


		' Side one of the grid starts at X2; its team ID and hat-colour boxes share this left
		' column.
		XCL = X2

		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamID1(HLP) = New TextBox
			With tbox_TeamID1(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				' The font is applied before sizing, so the height passed in is whatever the box
				' has after taking the Z3 font.
				.Size = New Size(X3, tbox_TeamID1(HLP).Height)
				.Name = "1." & HLP						' 1.1
			End With
			AddHandler tbox_TeamID1(HLP).TextChanged, AddressOf Handler_xtbox_TeamID_TextChanged
			pnl_FormDataInfo.Controls.Add(tbox_TeamID1(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamID1(HLP).Visible = CtrlInitialVisibleState

		Next

		' Side two starts to the right of the Pos column: after the race columns come five X7 + X8
		' steps, then the Pos box width X7, then a gap of X4 mirroring the left one.
		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + (5 * (X7 + X8) + X7 + X4)
		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamID2(HLP) = New TextBox
			With tbox_TeamID2(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				.Size = New Size(X3, tbox_TeamID2(HLP).Height)
				.Name = "2." & HLP
			End With
			AddHandler tbox_TeamID2(HLP).TextChanged, AddressOf Handler_xtbox_TeamID_TextChanged
			pnl_FormDataInfo.Controls.Add(tbox_TeamID2(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamID2(HLP).Visible = CtrlInitialVisibleState
		Next

		XCL = X2
		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamHCN1(HLP) = New TextBox
			With tbox_TeamHCN1(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				' Width X3 / 2 is a Double converted implicitly with banker's rounding, so X3 = 75
				' gives 38 and X3 = 70 gives 35; the height is taken from tbox_TeamID1, which
				' therefore must be built first.
				.Size = New Size(X3 / 2, tbox_TeamID1(HLP).Height)
				' Hat-colour box names hold only the line number, so the same name repeats across
				' all four hat-colour columns.
				.Name = "" & HLP						' 1
			End With
			AddHandler tbox_TeamHCN1(HLP).Click, AddressOf Handler_OSSHatColor_Click
			AddHandler tbox_TeamHCN1(HLP).MouseHover, AddressOf Handler_HatColorCursor
			pnl_FormDataInfo.Controls.Add(tbox_TeamHCN1(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamHCN1(HLP).Visible = CtrlInitialVisibleState
		Next
		' Moves right by half the first team ID box width, so on side one the HCo boxes sit
		' immediately after the HCN boxes; X3 = 80 puts them at X2 + 40.
		XCL = XCL + CInt(tbox_TeamID1(1).Width / 2)

		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamHCo1(HLP) = New TextBox
			With tbox_TeamHCo1(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				.Size = New Size(X3 / 2, tbox_TeamID1(HLP).Height)
				.Name = "" & HLP						' 1
			End With
			AddHandler tbox_TeamHCo1(HLP).Click, AddressOf Handler_OSSHatColor_Click
			AddHandler tbox_TeamHCo1(HLP).MouseHover, AddressOf Handler_HatColorCursor
			pnl_FormDataInfo.Controls.Add(tbox_TeamHCo1(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamHCo1(HLP).Visible = CtrlInitialVisibleState
		Next

		' On side two the order is mirrored: HCo2 comes first at the side-two start and HCN2
		' follows half a box width to the right.
		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + (5 * (X7 + X8) + X7 + X4)
		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamHCo2(HLP) = New TextBox
			With tbox_TeamHCo2(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				' Height is read from tbox_TeamID1 rather than tbox_TeamID2; both use the same
				' font and width setup.
				.Size = New Size(X3 / 2, tbox_TeamID1(HLP).Height)
				.Name = "" & HLP						' 1
			End With
			AddHandler tbox_TeamHCo2(HLP).MouseHover, AddressOf Handler_HatColorCursor
			AddHandler tbox_TeamHCo2(HLP).Click, AddressOf Handler_OSSHatColor_Click
			pnl_FormDataInfo.Controls.Add(tbox_TeamHCo2(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamHCo2(HLP).Visible = CtrlInitialVisibleState
		Next
		XCL = XCL + CInt(tbox_TeamID2(1).Width / 2)

		For HLP = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + HLP * Y5 - Y5
			tbox_TeamHCN2(HLP) = New TextBox
			With tbox_TeamHCN2(HLP)
				.Location = New Point(XCL, YCL)
				.Font = New Font("Arial", Z3, FontStyle.Bold Or FontStyle.Italic)
				.Size = New Size(X3 / 2, tbox_TeamID2(HLP).Height)
				.Name = "" & HLP						' 1
			End With
			AddHandler tbox_TeamHCN2(HLP).MouseHover, AddressOf Handler_HatColorCursor
			AddHandler tbox_TeamHCN2(HLP).Click, AddressOf Handler_OSSHatColor_Click
			pnl_FormDataInfo.Controls.Add(tbox_TeamHCN2(HLP))
			NumCtrls = NumCtrls + 1
			tbox_TeamHCN2(HLP).Visible = CtrlInitialVisibleState
		Next

		WID = X5
		For HLP = 1 To PreparedOSSRaces
			' Race column h starts at X2 + X3 + X4 + (h - 1) * (X7 + X8), so races are one X7 + X8
			' pitch apart after the left team column and the X4 gap.
			XCL = X2 + X3 + X4 + (HLP * (X7 + X8)) - X7 - X8
			For SLN = 1 To PreparedOSSLines
				YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
				' Input boxes start read-only, outside the tab order and in the start colour; Name
				' "race.line" such as "3.5" identifies the cell to the shared TextChanged and
				' focus handlers.
				tbox_RRE(HLP, SLN) = New NumbersOnlyTextBox
				With tbox_RRE(HLP, SLN)
					.Location = New Point(XCL, YCL)
					.Size = New Size(WID, 15)
					.Name = "" & HLP & "." & SLN
					.BackColor = ColorInputBoxStart
					.ReadOnly = True
					.TabStop = False
					.TextAlign = HorizontalAlignment.Center
				End With
				AddHandler tbox_RRE(HLP, SLN).TextChanged, AddressOf Handler_RaceInputChanged
				AddHandler tbox_RRE(HLP, SLN).GotFocus, AddressOf Handler_tbox_RRE_GotFocus
				AddHandler tbox_RRE(HLP, SLN).LostFocus, AddressOf Handler_tbox_RRE_LostFocus
				pnl_FormDataInfo.Controls.Add(tbox_RRE(HLP, SLN))
				NumCtrls = NumCtrls + 1
				tbox_RRE(HLP, SLN).Visible = CtrlInitialVisibleState
			Next
		Next

		For HLP = 1 To PreparedOSSRaces
			' Each sum box sits right of its input box at the same column start plus X5 (input
			' width) plus X6 (gap).
			XCL = X2 + X3 + X4 + X5 + X6 + (HLP * (X7 + X8)) - X7 - X8
			For SLN = 1 To PreparedOSSLines
				YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5							' incrementations
				tbox_RRS(HLP, SLN) = New TextBox
				With tbox_RRS(HLP, SLN)
					.Location = New Point(XCL, YCL)
					.Size = New Size(X5, 15)
					.BackColor = ColorSumBoxStart
					.ReadOnly = True
					' Sum boxes get no Name and no handlers, so nothing here reacts to their text.
					.TabStop = False
					' SUM Box - local maximum and minimum does not make sence here
					.TextAlign = HorizontalAlignment.Center
				End With
				pnl_FormDataInfo.Controls.Add(tbox_RRS(HLP, SLN))
				NumCtrls = NumCtrls + 1
				tbox_RRS(HLP, SLN).Visible = CtrlInitialVisibleState
			Next
		Next


		WID = X5
		' One total box a line, made in the first race column; LoadHeat moves it into place.
		For HLP = 1 To 1
			' With HLP fixed at 1 this is X2 + X3 + X4, the first race column; the box is X7 wide
			' rather than the X5 of a race input.
			XCL = X2 + X3 + X4 + (HLP * (X7 + X8)) - X7 - X8
			For SLN = 1 To PreparedOSSLines
				YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
				tbox_TRRE(SLN) = New NumbersOnlyTextBox
				With tbox_TRRE(SLN)
					.Location = New Point(XCL, YCL)
					.Size = New Size(X7, 15)
					.Name = "" & SLN
					.BackColor = ColorInputBoxStart
					.ReadOnly = True
					.TabStop = False
					' INPUT Box
					.TextAlign = HorizontalAlignment.Center
				End With
				AddHandler tbox_TRRE(SLN).TextChanged, AddressOf Handler_TotalRaceInputChanged
				AddHandler tbox_TRRE(SLN).GotFocus, AddressOf Handler_tbox_TRRE_GotFocus
				AddHandler tbox_TRRE(SLN).LostFocus, AddressOf Handler_tbox_TRRE_LostFocus
				pnl_FormDataInfo.Controls.Add(tbox_TRRE(SLN))
				NumCtrls = NumCtrls + 1
				tbox_TRRE(SLN).Visible = CtrlInitialVisibleState
			Next
		Next

		' PP sits in the column straight after the last race, at PreparedOSSRaces pitches past the
		' race start; with 4 races that is X2 + X3 + X4 + 4 * (X7 + X8).
		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			tbox_PP(SLN) = New NumbersOnlyTextBox
			With tbox_PP(SLN)
				.Location = New Point(XCL, YCL)
				.Size = New Size(X7, 15)
				.Name = "" & SLN
				.ReadOnly = True
				.TabStop = False
				' INPUT Box
				.TextAlign = HorizontalAlignment.Center
			End With
			AddHandler tbox_PP(SLN).TextChanged, AddressOf Handler_PP_Changed
			AddHandler tbox_PP(SLN).GotFocus, AddressOf Handler_tbox_PP_GotFocus
			AddHandler tbox_PP(SLN).LostFocus, AddressOf Handler_tbox_PP_LostFocus
			pnl_FormDataInfo.Controls.Add(tbox_PP(SLN))
			NumCtrls = NumCtrls + 1
			tbox_PP(SLN).Visible = CtrlInitialVisibleState
		Next

		' Totals, CF, GT, TBeF and Pos follow PP at 1 to 5 extra pitches of X7 + X8, each X7 wide.
		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 1 * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			tbox_Totals(SLN) = New TextBox
			With tbox_Totals(SLN)
				.Location = New Point(XCL, YCL)
				.Size = New Size(X7, 15)
				.ReadOnly = True
				.TabStop = False
				.TextAlign = HorizontalAlignment.Center
			End With
			pnl_FormDataInfo.Controls.Add(tbox_Totals(SLN))
			NumCtrls = NumCtrls + 1
			tbox_Totals(SLN).Visible = CtrlInitialVisibleState
		Next

		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 2 * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			tbox_CF(SLN) = New TextBox
			With tbox_CF(SLN)
				.Location = New Point(XCL, YCL)
				.Size = New Size(X7, 15)
				.Name = "" & SLN
				.ReadOnly = True
				.TabStop = False
				.TextAlign = HorizontalAlignment.Center
			End With
			pnl_FormDataInfo.Controls.Add(tbox_CF(SLN))
			NumCtrls = NumCtrls + 1
			tbox_CF(SLN).Visible = CtrlInitialVisibleState
		Next

		' -----------------
		'Tbox_GT
		' -----------------

		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 3 * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			tbox_GT(SLN) = New TextBox
			With tbox_GT(SLN)
				.Location = New Point(XCL, YCL)
				.Size = New Size(X7, 15)
				.Name = "" & SLN
				.ReadOnly = True
				.TabStop = False
				.Text = ""
				.TextAlign = HorizontalAlignment.Center
			End With
			pnl_FormDataInfo.Controls.Add(tbox_GT(SLN))
			NumCtrls = NumCtrls + 1
			tbox_GT(SLN).Visible = CtrlInitialVisibleState
		Next

		' --------------------------
		'TBeF combo boxes and labels with the markers
		' --------------------------

		LWC = 0.6				' Label Width Coefficient
		' The X7-wide TBeF column is split into 60% combo box and 30% label with a 10% gap
		' between; X7 = 50 gives 30, 15 and a gap of 5.
		LW1 = LWC * X7				' Label Width 1 (combobox)
		LW2 = (1 - LWC - 0.1) * X7		' Label Width 2 (label)

		' TB eF Combo Boxes
		XCLT = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 4 * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCLT = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			cbox_TBeF(SLN) = New ComboBox
			With cbox_TBeF(SLN)
				.Location = New Point(XCLT, YCLT)
				' LW1 is a Double and is rounded to Integer for the Size, as with the label width
				' LW2 below.
				.Size = New Size(LW1, 14)
				.TabStop = False
				' Assigning the Integer SLN to Name relies on Option Strict Off, giving names "1",
				' "2" and so on.
				.Name = SLN			' nee 14 Jul 2012
				' Combo boxes start disabled and outside the tab order, unlike the labels beside
				' them.
				.Enabled = False
			End With
			AddHandler cbox_TBeF(SLN).SelectedIndexChanged, AddressOf Handler_cbox_TBeF_SelectedIndexChanged
			AddHandler cbox_TBeF(SLN).GotFocus, AddressOf Handler_cbox_TBF_GotFocus
			AddHandler cbox_TBeF(SLN).LostFocus, AddressOf Handler_cbox_TBF_LostFocus
			pnl_FormDataInfo.Controls.Add(cbox_TBeF(SLN))
			NumCtrls = NumCtrls + 1
			cbox_TBeF(SLN).Visible = CtrlInitialVisibleState
		Next

		' Element 0 of lbl_TBeF is used only in auto-test mode; it has no Location, so it sits at
		' the panel's top-left corner.
		If tpAutoTest = True Then
			lbl_TBeF(0) = New Label
			lbl_TBeF(0).Size = New Size(LW1, 17)
			lbl_TBeF(0).Text = "TBeF X Marker"
			pnl_FormDataInfo.Controls.Add(lbl_TBeF(0))
			NumCtrls = NumCtrls + 1
			lbl_TBeF(0).Visible = CtrlInitialVisibleState
		End If										' autotest

		' TBeF Data Labels and the X markers
		XCLT = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 4 * (X7 + X8) + LW1 + 0.1 * X7
		For SLN = 1 To PreparedOSSLines
			YCLT = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			lbl_TBeF(SLN) = New Label
			With lbl_TBeF(SLN)
				.Location = New Point(XCLT, YCLT)
				.Size = New Size(LW2, 17)
				.AutoSize = False
				.TabStop = False
				.Enabled = True
			End With
			pnl_FormDataInfo.Controls.Add(lbl_TBeF(SLN))
			NumCtrls = NumCtrls + 1
			lbl_TBeF(SLN).Visible = CtrlInitialVisibleState
		Next

		XCL = X2 + X3 + X4 + PreparedOSSRaces * (X7 + X8) + 5 * (X7 + X8)
		For SLN = 1 To PreparedOSSLines
			YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
			tbox_Pos(SLN) = New TextBox
			With tbox_Pos(SLN)
				.Location = New Point(XCL, YCL)
				.Size = New Size(X7, 15)
				.ReadOnly = True
				.TabStop = False										' 3 Feb 2013
				.TextAlign = HorizontalAlignment.Center
			End With
			pnl_FormDataInfo.Controls.Add(tbox_Pos(SLN))
			NumCtrls = NumCtrls + 1
			tbox_Pos(SLN).Visible = CtrlInitialVisibleState
		Next

		' After the Pos loop SLN equals PreparedOSSLines + 1, so this YCL is the row just below
		' the last line; with 10 lines it is Y1 + Y2 + Y3 + Y4 + 10 * Y5.
		YCL = Y1 + Y2 + Y3 + Y4 + SLN * Y5 - Y5
		For HLP = 1 To PreparedOSSRaces
			XCL = X2 + X3 + X4 + (HLP * (X7 + X8)) - X7 - X8
			btn_CloseRace(HLP) = New Button
			' Name holds the race number, so the shared Click handler's sender carries the race to
			' close; all buttons start disabled.
			btn_CloseRace(HLP).Name = "" & HLP
			With btn_CloseRace(HLP)
				.Location = New Point(XCL, YCL)
				.Text = CloseRaceButtonText()
				.Size = New Size(X7, 10)
				.AutoSize = True
				.TextAlign = ContentAlignment.TopCenter
				.Enabled = False
				.BackColor = CloseRaceButtonBackColor
				.ForeColor = CloseRaceButtonForeColor
			End With
			AddHandler btn_CloseRace(HLP).Click, AddressOf Handler_btn_CloseRace_Click
			pnl_FormDataInfo.Controls.Add(btn_CloseRace(HLP))
			NumCtrls = NumCtrls + 1
			btn_CloseRace(HLP).Visible = CtrlInitialVisibleState
		Next

		' Position reuses XCL and YCL left by the close-race loop, the last race column and the
		' row below the lines; if PreparedOSSRaces were 0 that loop would not run and XCL would
		' still hold the Pos column start.
		btn_CloseTotals = New Button
		btn_CloseTotals.Text = CloseAllRacesButtonText()
		With btn_CloseTotals
			.Location = New Point(XCL, YCL)
			.Size = New Size(X7, 10)
			.AutoSize = True
			.TextAlign = ContentAlignment.TopCenter
			.Enabled = False
		End With
		AddHandler btn_CloseTotals.Click, AddressOf Handler_btn_CloseTotals_Click
		pnl_FormDataInfo.Controls.Add(btn_CloseTotals)
		NumCtrls = NumCtrls + 1
		btn_CloseTotals.Visible = CtrlInitialVisibleState


		' -----------------
		'Button Buttons ViewResults
		' -----------------

		xbtn_ViewResults(1) = New Button
		xbtn_ViewResults(1).AutoSize = True
		xbtn_ViewResults(1).Text = txtF05T320				'"View Results for Team1"
		With xbtn_ViewResults(1)
			.Location = New Point(30, YCL)
		End With
		AddHandler xbtn_ViewResults(1).Click, AddressOf Handler_btn_ViewResults_Click
		pnl_FormDataInfo.Controls.Add(xbtn_ViewResults(1))
		NumCtrls = NumCtrls + 1
		xbtn_ViewResults(1).Visible = CtrlInitialVisibleState

		xbtn_ViewResults(2) = New Button
		xbtn_ViewResults(2).AutoSize = True
		xbtn_ViewResults(2).Text = txtF05T320				'"View Results for Team2"
		With xbtn_ViewResults(2)
			.Location = New Point(550, YCL)
		End With
		AddHandler xbtn_ViewResults(2).Click, AddressOf Handler_btn_ViewResults_Click
		pnl_FormDataInfo.Controls.Add(xbtn_ViewResults(2))
		NumCtrls = NumCtrls + 1
		xbtn_ViewResults(2).Visible = CtrlInitialVisibleState

		' Test buttons use fixed pixel positions at Y 400, with side-one buttons at X 100 or 180
		' and side-two buttons at X 600 or 680.
		xbtn_TestFill1Race(1) = New Button
		xbtn_TestFill1Race(1).AutoSize = True
		xbtn_TestFill1Race(1).Text = txtF05T335				'"Fill 1 Race for Team 1"
		With xbtn_TestFill1Race(1)
			.Location = New Point(100, 400)
		End With
		AddHandler xbtn_TestFill1Race(1).Click, AddressOf Handler_btn_TestFill1Race_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestFill1Race(1))
		NumCtrls = NumCtrls + 1
		xbtn_TestFill1Race(1).Visible = CtrlInitialVisibleState

		xbtn_TestFill1Race(2) = New Button
		xbtn_TestFill1Race(2).AutoSize = True
		xbtn_TestFill1Race(2).Text = txtF05T335				'"Fill 1 Race for Team 2"
		With xbtn_TestFill1Race(2)
			.Location = New Point(600, 400)
		End With
		AddHandler xbtn_TestFill1Race(2).Click, AddressOf Handler_btn_TestFill1Race_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestFill1Race(2))
		NumCtrls = NumCtrls + 1
		xbtn_TestFill1Race(2).Visible = CtrlInitialVisibleState

		xbtn_TestFillAllRaces(1) = New Button
		xbtn_TestFillAllRaces(1).AutoSize = True
		xbtn_TestFillAllRaces(1).Text = txtF05T336			'"Fill All Races for Team 1"
		With xbtn_TestFillAllRaces(1)
			.Location = New Point(180, 400)
		End With
		AddHandler xbtn_TestFillAllRaces(1).Click, AddressOf Handler_btn_TestFillAllRaces_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestFillAllRaces(1))
		NumCtrls = NumCtrls + 1
		xbtn_TestFillAllRaces(1).Visible = CtrlInitialVisibleState

		xbtn_TestFillAllRaces(2) = New Button
		xbtn_TestFillAllRaces(2).AutoSize = True
		xbtn_TestFillAllRaces(2).Text = txtF05T336			'"Fill All Races for Team 2"
		With xbtn_TestFillAllRaces(2)
			.Location = New Point(680, 400)
		End With
		AddHandler xbtn_TestFillAllRaces(2).Click, AddressOf Handler_btn_TestFillAllRaces_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestFillAllRaces(2))
		NumCtrls = NumCtrls + 1
		xbtn_TestFillAllRaces(2).Visible = CtrlInitialVisibleState

		xbtn_TestCloseHeat(1) = New Button
		xbtn_TestCloseHeat(1).AutoSize = True
		xbtn_TestCloseHeat(1).Text = txtF05T200				'"Close the Heat and Show Certification Form"
		With xbtn_TestCloseHeat(1)
			.Location = New Point(180, 400)
		End With
		AddHandler xbtn_TestCloseHeat(1).Click, AddressOf Handler_btn_TestCloseHeat_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestCloseHeat(1))
		NumCtrls = NumCtrls + 1
		xbtn_TestCloseHeat(1).Visible = CtrlInitialVisibleState

		xbtn_TestCloseHeat(2) = New Button
		xbtn_TestCloseHeat(2).AutoSize = True
		xbtn_TestCloseHeat(2).Text = txtF05T200				'"Close the Heat and Show Certification Form"
		With xbtn_TestCloseHeat(2)
			.Location = New Point(680, 400)
		End With
		AddHandler xbtn_TestCloseHeat(2).Click, AddressOf Handler_btn_TestCloseHeat_Click
		pnl_FormDataInfo.Controls.Add(xbtn_TestCloseHeat(2))
		NumCtrls = NumCtrls + 1
		xbtn_TestCloseHeat(2).Visible = CtrlInitialVisibleState

		HH = 20		' Y1			' defines the left upper corner of the Headings
		SH = 0		' no horizontal spacing between Headings - reference for everything
		ISH = 0												' Input/Sum Boundary Horizontal gap
		PIN = 20			' Y2
		HQH = 20			' Y3
		' Derived spacing equal to input box width, input-to-sum gap, sum box width and X8.
		pnl_PaintInc = X5 + X6 + X5 + X8
	End Sub


End Class
