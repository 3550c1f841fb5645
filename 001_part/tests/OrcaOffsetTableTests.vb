''' <summary>
''' Loads the plug-in assembly through RhinoHost, runs the OrcaOffsetTable command with Console
''' output captured, and checks the captured macro text. Every test calls RunOrcaOffsetTable afresh
''' and then searches that text for the RunScript wrapper, loop bounds or If nesting.
''' </summary>
Public Class OrcaOffsetTableTests

  ''' <summary>
  ''' Loads the plug-in file in the Rhino stand-in and runs the command, keeping the command
  ''' history that RunScript writes.
  ''' </summary>
  Private Shared Function RunOrcaOffsetTable(ByRef result As IRhinoCommand.result) As String
    Dim host As RhinoHost = RhinoHost.LoadPlugIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Orca3DOffsetTable.dll"))
    Assert.Equal(New Guid("ebb1d407-d813-4499-949a-2b5c412d026a"), host.PlugIn.PlugInID())
    Dim history As New StringWriter()
    Dim output As TextWriter = Console.Out
    Console.SetOut(history)
    Try
      result = host.RunCommand("OrcaOffsetTable")
    Finally
      ' Restoring Console.Out in Finally keeps later tests from writing into this StringWriter
      ' when the command throws.
      Console.SetOut(output)
    End Try
    Return history.ToString()
  End Function

  <Fact>
  Public Sub HostRunsOrcaOffsetTableAndRhinoGetsOneMacroWithTheWholeScript()
    Dim result As IRhinoCommand.result
    Dim macro As String = RunOrcaOffsetTable(result)
    Assert.Equal(IRhinoCommand.result.success, result)
    Assert.StartsWith("! -_RunScript (" & vbCrLf, macro)
    ' The first and last positions match only when the RunScript prefix occurs exactly once.
    Assert.Equal(macro.IndexOf("-_RunScript ("), macro.LastIndexOf("-_RunScript ("))
    ' The trailing $ requires the macro to end right after the closing parenthesis and one
    ' newline.
    Assert.Matches("\r\nSub OffsetTable\(successful\)\r\n(.|\n)*\r\nEnd Sub\r\n\)" & Environment.NewLine & "$", macro)
  End Sub

  ''' <summary>
  ''' Returns the block If statements of the macro that enclose the first line holding fragment.
  ''' </summary>
  Private Shared Function EnclosingIfs(macro As String, fragment As String) As List(Of String)
    Dim open As New List(Of String)
    ' Trimming lets indented statements match the anchored patterns below.
    For Each statement As String In macro.Split({vbCrLf}, StringSplitOptions.None).Select(Function(line) line.Trim())
      If statement.Contains(fragment) Then Return open
      ' Only block Ifs are pushed: after Then there may be just a comment, so a single-line "If x
      ' Then y" is skipped.
      If Text.RegularExpressions.Regex.IsMatch(statement, "^(?i)If\b.*\bThen\s*('.*)?$") Then
        open.Add(statement)
      ElseIf Text.RegularExpressions.Regex.IsMatch(statement, "^(?i)End If\b") Then
        ' Each End If pops the innermost open If, so the list works as a stack.
        open.RemoveAt(open.Count - 1)
      End If
    Next
    ' Nothing means the fragment never appeared.
    Return Nothing
  End Function

  <Fact>
  Public Sub TableRowsAreCountedOverTheSameColumnsThatSizedThem()
    Dim macro As String = RunOrcaOffsetTable(Nothing)
    ' Group 1 is the For line directly after each row-count assignment, in macro order.
    Dim counts As String() = Text.RegularExpressions.Regex.Matches(macro, "NumberOfPrintRows = NumberOf(?:ButtockHts|WaterlineHB)\(i,0\)[^\n]*\n\s*(For j=0 To [^\r]*)").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value.TrimEnd()).ToArray()
    Assert.Equal({"For j=0 To NumberOfButtocks + NumberOf3DCurves - 1", "For j=0 To NumberOfButtocks + NumberOf3DCurves - 1",
                  "For j=0 To NumberOfWaterlines + NumberOf3DCurves - 1", "For j=0 To NumberOfWaterlines + NumberOf3DCurves - 1"}, counts)
  End Sub

  <Fact>
  Public Sub WaterlineTitleBlockGoesOnlyOnTheWaterlineSheet()
    Dim macro As String = RunOrcaOffsetTable(Nothing)
    Assert.Contains("If TotalPrintRowsWL Then", EnclosingIfs(macro, "extrarows2.EntireRow.Insert"))
  End Sub

End Class
