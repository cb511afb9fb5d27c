''' <summary>
''' Edits the default start weekday, time and arena and those of every heat. The arrays are changed
''' in place on OK: the defaults at index 0, the heats at (session, heat) for the heats that
''' Comp.OssNumHeats gives.
''' </summary>
Public Class frm_TimeArena
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The six arrays are the caller's own arrays, held by reference. Only btn_OK_Click writes into
    ''' them, so the caller sees the edits in those arrays after OK, without any return value.
    ''' </summary>
    Private ReadOnly _defaultStartWeekday() As String
    Private ReadOnly _defaultStartTime() As DateTime
    Private ReadOnly _defaultArena() As String
    Private ReadOnly _startWeekday(,) As String
    Private ReadOnly _startTime(,) As DateTime
    Private ReadOnly _arena(,) As String
    ' Row 0 holds the defaults, the others one heat each; _rowHeat gives session and heat of a row.
    Private ReadOnly cbox_Weekday As New List(Of ComboBox)
    Private ReadOnly dtp_Time As New List(Of DateTimePicker)
    Private ReadOnly tbox_Arena As New List(Of TextBox)
    ''' <summary>
    ''' Holds one entry fewer than the control lists, because the defaults row has no heat. Control
    ''' row i maps to _rowHeat(i - 1).
    ''' </summary>
    Private ReadOnly _rowHeat As New List(Of Point)

    ''' <summary>
    ''' The default arrays need an index 0. The heat arrays are read from index 1 in both
    ''' dimensions, so their row 0 and column 0 are never shown or written here.
    ''' </summary>
    Public Sub New(ByVal defaultStartWeekday() As String, ByVal defaultStartTime() As DateTime, ByVal defaultArena() As String, _
                   ByVal startWeekday(,) As String, ByVal startTime(,) As DateTime, ByVal arena(,) As String)
        _defaultStartWeekday = defaultStartWeekday
        _defaultStartTime = defaultStartTime
        _defaultArena = defaultArena
        _startWeekday = startWeekday
        _startTime = startTime
        _arena = arena
        InitDialog(Me, "Configure Start Time and Arena")

        Place(Me, New Label, 190, 12, "Weekday")
        Place(Me, New Label, 320, 12, "Start time")
        Place(Me, New Label, 410, 12, "Arena")
        ' The defaults row is added first, so it is index 0 in every control list; btn_Apply_Click
        ' and btn_OK_Click both rely on that.
        AddRow(Me, "Default:", 36, defaultStartWeekday(0), defaultStartTime(0), defaultArena(0))
        Dim btn_Apply = Place(Me, New Button With {.Width = 200}, 190, 66, "Apply default to all heats")
        AddHandler btn_Apply.Click, AddressOf btn_Apply_Click

        Dim pnl As New Panel With {.AutoScroll = True, .BorderStyle = BorderStyle.FixedSingle}
        Dim y As Integer = 4
        ' Heats per session are capped by both Comp.OssNumHeats(s) and the array's second bound.
        ' For example, a bound of 3 with 5 heats gives rows 1 to 3 only, and a count of 0 adds no
        ' rows for that session.
        For s As Integer = 1 To startWeekday.GetUpperBound(0)
            For h As Integer = 1 To Math.Min(Comp.OssNumHeats(s), startWeekday.GetUpperBound(1))
                _rowHeat.Add(New Point(s, h))
                AddRow(pnl, Comp.HeatDesc(s, h, Comp.OssNumHeats(s), True, True, True, False) & ":", y, _
                       startWeekday(s, h), startTime(s, h), arena(s, h))
                y += 30
            Next
        Next
        ' Each row adds 30 to y, and the height is capped at 420, so long lists scroll. For
        ' example, 10 rows give y = 304 and a height of 308, while 20 rows give 604, capped to
        ' 420.
        pnl.Size = New Size(560, Math.Min(y + 4, 420))
        Place(Me, pnl, 12, 104)
        ' Only the OK button is hooked here, so no other way of closing writes to the arrays.
        AddHandler AddOkCancel(Me).Click, AddressOf btn_OK_Click
    End Sub

    Private Sub AddRow(ByVal parent As Control, ByVal caption As String, ByVal y As Integer, _
                       ByVal weekday As String, ByVal time As DateTime, ByVal arena As String)
        Dim cbox As New ComboBox With {.Width = 120}
        cbox.Items.Add("")
        ' Item 0 is blank so that no weekday can be chosen. With d Mod 7, d = 1 to 6 gives
        ' DayNames(1) to DayNames(6), Monday to Saturday, and d = 7 gives DayNames(0), Sunday.
        ' Invariant names are the same in every culture.
        For d As Integer = 1 To 7
            cbox.Items.Add(Globalization.DateTimeFormatInfo.InvariantInfo.DayNames(d Mod 7))
        Next
        ' Text is set rather than an index, so a stored weekday that is not among the items is
        ' still shown and kept.
        cbox.Text = weekday
        ' The picker shows only the time; a time it cannot hold (such as an unset one) starts at 09:00.
        Dim dtp As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "HH:mm", _
                                            .ShowUpDown = True, .Width = 80}
        If time >= DateTimePicker.MinimumDateTime AndAlso time <= DateTimePicker.MaximumDateTime Then
            dtp.Value = time
        Else
            ' On OK the picker's whole Value is written back. An unset time left untouched is
            ' therefore stored as today's date at 09:00.
            dtp.Value = DateTime.Today.AddHours(9)
        End If
        Place(parent, New Label, 4, y + 4, caption)
        cbox_Weekday.Add(Place(parent, cbox, 178, y))
        dtp_Time.Add(Place(parent, dtp, 308, y))
        tbox_Arena.Add(Place(parent, New TextBox With {.Width = 140, .Text = arena}, 398, y))
    End Sub

    Private Sub btn_Apply_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Starts at 1 to skip the defaults row. It copies what the defaults row shows now,
        ' including unsaved edits, and nothing is stored until OK.
        For i As Integer = 1 To cbox_Weekday.Count - 1
            cbox_Weekday(i).Text = cbox_Weekday(0).Text
            dtp_Time(i).Value = dtp_Time(0).Value
            tbox_Arena(i).Text = tbox_Arena(0).Text
        Next
    End Sub

    Private Sub btn_OK_Click(ByVal sender As Object, ByVal e As EventArgs)
        _defaultStartWeekday(0) = cbox_Weekday(0).Text
        _defaultStartTime(0) = dtp_Time(0).Value
        _defaultArena(0) = tbox_Arena(0).Text
        ' Rows are written in the order they were built, so each row's session and heat come from
        ' _rowHeat(i - 1).
        For i As Integer = 1 To cbox_Weekday.Count - 1
            Dim s As Integer = _rowHeat(i - 1).X
            Dim h As Integer = _rowHeat(i - 1).Y
            _startWeekday(s, h) = cbox_Weekday(i).Text
            _startTime(s, h) = dtp_Time(i).Value
            _arena(s, h) = tbox_Arena(i).Text
        Next
    End Sub

End Class
