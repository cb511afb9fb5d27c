''' <summary>
''' The competition file in the competitions folder: the version line, then one
''' "Label, Key=K, Value=V" line per value as Comp.SaveComp460x writes it.
''' </summary>
Public Module M3

    ''' <summary>
    ''' Saves the competition. A new competition's file name comes without ".dat", which is added.
    ''' </summary>
    Public Sub WriteCompFile(ByVal fileName As String)
        If Not fileName.EndsWith(".dat", StringComparison.OrdinalIgnoreCase) Then fileName &= ".dat"
        Try
            Comp.SaveComp460x(spCompFolder & fileName)
        Catch ex As Exception
            MsgBox("Unable to save the competition file " & fileName & "!" & vbCrLf & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a competition file written by WriteCompFile into Comp. cc, the structure of the old
    ''' file versions, is left as it is. A line that does not start with a label of the file
    ''' continues the value of the line before it, as a value may hold line breaks.
    ''' </summary>
    Public Sub xReadCompFile(ByVal fileName As String, ByRef cc As CompetitionData, ByRef success As Boolean)
        Dim filePath As String = spCompFolder & fileName
        success = False
        Comp.ClearComp460x()
        If Not IO.File.Exists(filePath) Then
            MsgBox("Could not find the competition file " & filePath & "!", MsgBoxStyle.Critical)
            Exit Sub
        End If

        Try
            ' The version line ends with the writer's NewLine (vbCrLf, or vbLf under Mono on Linux),
            ' every other line with vbCrLf, which alone separates them; the last piece is the empty
            ' text after the final line break.
            Dim text As String = IO.File.ReadAllText(filePath)
            Dim versionEnd As Integer = text.IndexOf(ControlChars.Lf)
            Dim version As String = sp_thisGP_Version & sp_thisGP_Release & sp_thisGP_Fix
            If versionEnd < 0 OrElse text.Substring(0, versionEnd).TrimEnd(ControlChars.Cr) <> version Then
                Throw New FormatException("The file is not of version " & version & ".")
            End If
            Dim lines() As String = text.Substring(versionEnd + 1).Split({vbCrLf}, StringSplitOptions.None)
            Dim lineCount As Integer = lines.Length
            If lines(lineCount - 1) = "" Then lineCount -= 1

            Dim reader As Action(Of String, String) = Nothing
            Dim key As String = Nothing, value As String = Nothing
            For n As Integer = 0 To lineCount - 1
                Dim line As String = lines(n)
                Dim keyPos As Integer = line.IndexOf(", Key=", StringComparison.Ordinal)
                Dim valuePos As Integer = If(keyPos < 0, -1, line.IndexOf(", Value=", keyPos, StringComparison.Ordinal))
                Dim lineReader As Action(Of String, String) = Nothing
                If valuePos >= 0 Then lineReader = Comp.LabelReader(line.Substring(0, keyPos))
                If lineReader Is Nothing Then
                    If reader Is Nothing Then Throw New FormatException("Line " & (n + 2) & " has no known label.")
                    value &= vbCrLf & line
                Else
                    If reader IsNot Nothing Then reader(key, value)
                    reader = lineReader
                    key = line.Substring(keyPos + 6, valuePos - keyPos - 6)
                    value = line.Substring(valuePos + 8)
                End If
            Next
            If reader IsNot Nothing Then reader(key, value)
            success = True
        Catch ex As Exception
            Comp.ClearComp460x()
            MsgBox("The competition file " & fileName & " could not be read!" & vbCrLf & vbCrLf & ex.Message,
                   MsgBoxStyle.Critical)
        End Try
    End Sub

End Module
