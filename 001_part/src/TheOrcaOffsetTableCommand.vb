Imports RMA.Rhino
Imports RMA.OpenNURBS

''' <summary>
''' Registers a Rhino command whose whole job is to assemble a VBScript program as one text string
''' and hand it to Rhino's script runner, so every geometric and spreadsheet step happens inside
''' that script at run time. The script reads the boat's forward, starboard and up vectors from a
''' plug-in object and lets the user choose curves. It files each curve as a station, buttock,
''' waterline or 3D curve by testing which axis-aligned plane through its start point contains it.
''' It then sorts each group by its constant coordinate, intersects every station with every other
''' curve, and packs the results into two row-by-column print arrays. Each array is written in one
''' assignment into its own sheet of a new Excel workbook, which is then bordered, shaded, given a
''' six-row title block and left open. All steps share one set of script variables inside a single
''' Sub and must run in this order, because the counts found during classification size every later
''' array and spreadsheet range.
''' </summary>
<System.Runtime.InteropServices.Guid("a55e1426-c643-4c36-8a92-cf7087f4d59c")> _
Public Class TheOrcaOffsetTableCommand : Inherits MRhinoScriptCommand

  ''' <summary>
  ''' Returns the same GUID as the class attribute, and the two must stay identical because Rhino
  ''' identifies the command by this value; changing only one of them gives the class two different
  ''' identities.
  ''' </summary>
  Public Overrides Function CommandUUID() As System.Guid
    Return New System.Guid("{a55e1426-c643-4c36-8a92-cf7087f4d59c}")
  End Function

  ''' <summary>
  ''' Assigning to the function name sets its return value, so this returns the name users type at
  ''' the Rhino command line to start the offset table.
  ''' </summary>
  Public Overrides Function EnglishCommandName() As String
    EnglishCommandName = "OrcaOffsetTable"
    End Function

  ''' <summary>
  ''' Builds the entire VBScript source piece by piece into s_script, wraps it in a RunScript macro
  ''' and passes it to Rhino. Each appended piece ends with vbCrLf because VBScript treats a line
  ''' break as the end of a statement, and dropping one would fuse two statements. Quotes meant for
  ''' the script are doubled inside the VB literals, so a fragment written ""Station"" arrives in
  ''' the script as "Station". The command reports success as soon as the macro is handed over,
  ''' whatever the script later does.
  ''' </summary>
  Public Overrides Function RunCommand(ByVal context As IRhinoCommandContext) As IRhinoCommand.result

    ' The loader is called on every run of the command, before any script text is built, and its
    ' result is not checked here.
    LibraryLoader_ebb1d407_d813_4499_949a_2b5c412d026a.LoadLibraries()

    Dim s_script As String 

    ' The leading ! cancels any command already running, and -_RunScript calls the scripted,
    ' English-named form of RunScript. The opening parenthesis starts the inline script body,
    ' which the closing parenthesis appended as the very last piece finishes, so nothing may be
    ' appended after that closing piece.
    s_script = "! -_RunScript (" & vbCrLf

    ' start of the script all condensed into one string here
s_script = s_script & "'Option Explicit" & vbCrLf
' The script's first line keeps Option Explicit commented out, so names never declared with Dim,
' such as successful, Proceed, TotalPrintRows and ColumnLetter, come into existence on first use.
' On Error Resume Next at this top level lets the statements after a failing one still run.
s_script = s_script & "On Error Resume Next" & vbCrLf
' VBScript makes procedures defined anywhere in the script callable from its top level, so this
' call can come before the Sub. Arguments pass ByRef by default, which is how the Sub's assignment
' to successful reaches the If on the next line; names are not case-sensitive, so successful and
' Successful are one variable.
s_script = s_script & "Call OffsetTable(successful)" & vbCrLf
s_script = s_script & "If Successful Then" & vbCrLf
s_script = s_script & vbTab & "Rhino.Messagebox ""Offset Table Complete"",,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "Else" & vbCrLf
s_script = s_script & vbTab & "Rhino.Messagebox ""Error Encountered"",,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "End If" & vbCrLf
' Everything up to End Sub is one procedure whose working variables are locals for this run only.
' Successful is set to False early, so every Exit Sub taken after that point makes the caller show
' the error message, and when the plug-in object is missing the Else at the end sets it to False.
s_script = s_script & "Sub OffsetTable(successful)" & vbCrLf
s_script = s_script & vbTab & "'Version 1.04" & vbCrLf
s_script = s_script & vbTab & "'August 12, 2008" & vbCrLf
s_script = s_script & "  '7/09 Added ability to handle various coordinate orientations" & vbCrLf
s_script = s_script & "  On Error Resume Next" & vbCrLf
s_script = s_script & "  Dim orcaPlugIn" & vbCrLf
' The plug-in's scripting object is the only source of the boat's orientation vectors, and when
' IsNull reports no object the whole body of the Sub is skipped and the Else at the end reports it.
s_script = s_script & "  Set orcaPlugIn = Rhino.GetPluginObject(""Orca3D"")" & vbCrLf
s_script = s_script & "  If Not IsNull(orcaPlugIn) Then" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & vbTab & "Dim arrItems(2), arrModes(2), intResult" & vbCrLf
s_script = s_script & vbTab & "Dim NumberOfCurves, NumberOfStations, NumberOfButtocks, NumberOfWaterlines, NumberOf3DCurves " & vbCrLf
s_script = s_script & "  Dim arrXaxis, arrYaxis, arrZaxis, arrplane   'unit vectors for each axis" & vbCrLf
s_script = s_script & vbTab & "Dim arrAllCurves, arrCurves, arrStations(), arrButtocks(),arrWaterlines(),arr3DCurves()" & vbCrLf
s_script = s_script & "  Dim StrObject, StrObject2  " & vbCrLf
s_script = s_script & "  Dim i,j,k,a " & vbCrLf
s_script = s_script & "  Dim arrXvalue(), arrYvalue(), arrZvalue() 'holds the constant value for each curve" & vbCrLf
s_script = s_script & "  Dim arrStartPoint  'holds the coordinates of a point on the curve, used to construct a plane to determine the curve type" & vbCrLf
s_script = s_script & "  Dim dblHolder, strCurveHolder 'for the bubble sort" & vbCrLf
s_script = s_script & "  Dim arrIntersectB, arrIntersectW" & vbCrLf
s_script = s_script & "  Dim ButtockHeights, WLHalfBreadths" & vbCrLf
s_script = s_script & "  Dim NumberOfButtockHts, NumberOfWaterlineHB" & vbCrLf
s_script = s_script & "  Dim ButtockPrint" & vbCrLf
s_script = s_script & "  Dim Longl,Trans,Vert" & vbCrLf
s_script = s_script & "  Successful=False" & vbCrLf
s_script = s_script & "  'Initialize  " & vbCrLf
s_script = s_script & "  NumberOfCurves = 0 'sets the default number of curves to zero" & vbCrLf
s_script = s_script & "  NumberOfStations = 0" & vbCrLf
s_script = s_script & "  NumberOfButtocks = 0" & vbCrLf
s_script = s_script & "  NumberOfWaterlines = 0" & vbCrLf
s_script = s_script & "  NumberOf3DCurves = 0" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "  Dim updirection" & vbCrLf
s_script = s_script & "  Dim fwddirection" & vbCrLf
s_script = s_script & "  Dim stardirection" & vbCrLf
' The three vectors are read with Set because the plug-in returns objects exposing x, y and z.
' Each is copied into a plain three-element array because PlaneFromFrame below is given arrays,
' not these objects.
s_script = s_script & "  Set updirection = orcaPlugIn.UpVector" & vbCrLf
s_script = s_script & "  Set fwddirection = orcaPlugIn.ForwardVector" & vbCrLf
s_script = s_script & "  Set stardirection = orcaPlugIn.StarboardVector" & vbCrLf
s_script = s_script & "     " & vbCrLf
s_script = s_script & "  arrXaxis = Array(fwddirection.x,fwddirection.y,fwddirection.z)" & vbCrLf
s_script = s_script & "  arrYaxis = Array(stardirection.x,stardirection.y,stardirection.z)" & vbCrLf
s_script = s_script & "  arrZaxis = Array(updirection.x,updirection.y,updirection.z)  " & vbCrLf
' Longl, Trans and Vert record which coordinate index, 0 for x, 1 for y and 2 for z, runs along
' the forward, starboard and up vectors. Later code uses them to pick the right component of a
' point whatever the model's orientation. The tests run x, then y, then z, and each match
' overwrites the previous one, so for a vector with several nonzero components the last one wins.
' For example, a forward vector of (0,-1,0) leaves Longl at 1, and an up vector of (0,0,1) sets
' Vert to 2.
s_script = s_script & "  If(fwddirection.x <> 0) Then" & vbCrLf
s_script = s_script & "  Longl = 0" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(fwddirection.y <> 0) Then" & vbCrLf
s_script = s_script & "  Longl = 1" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(fwddirection.z <> 0) Then" & vbCrLf
s_script = s_script & "  Longl = 2" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(updirection.x <> 0) Then" & vbCrLf
s_script = s_script & "  Vert = 0" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(updirection.y <> 0) Then" & vbCrLf
s_script = s_script & "  Vert = 1" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(updirection.z <> 0) Then" & vbCrLf
s_script = s_script & "  Vert = 2" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(stardirection.x <> 0) Then" & vbCrLf
s_script = s_script & "  Trans = 0" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(stardirection.y <> 0) Then" & vbCrLf
s_script = s_script & "  Trans = 1" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If(stardirection.z <> 0) Then" & vbCrLf
s_script = s_script & "  Trans = 2" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & vbTab & "'Select the curves  " & vbCrLf
s_script = s_script & vbTab & "" & vbCrLf
' The three menu entries map to intResult values 0, 1 and 2 by their position in arrItems, and the
' arrModes values are passed to PopupMenu as given. Reordering the items would change which branch
' below handles each choice.
s_script = s_script & vbTab & "arrItems(0) = ""Include all Curves""   " & vbTab & vbTab & ": arrModes(0) = 2 " & vbCrLf
s_script = s_script & vbTab & "arrItems(1) = ""Include Orca3D Curves Only""  : arrModes(1) = 0 " & vbCrLf
s_script = s_script & vbTab & "arrItems(2) = ""Select Curves to include""    : arrModes(2) = 0" & vbCrLf
s_script = s_script & vbTab & "intResult = Rhino.PopupMenu(arrItems, arrModes)" & vbCrLf
s_script = s_script & vbTab & "If (intResult = 0) Then 'Select all of the curves in the model" & vbCrLf
s_script = s_script & vbTab & vbTab & "arrCurves = Rhino.ObjectsByType (4)" & vbCrLf
s_script = s_script & vbTab & "ElseIf (intResult = 1) Then 'Select only Orca3D curves" & vbCrLf
s_script = s_script & vbTab & vbTab & "arrAllCurves = Rhino.ObjectsByType (4)" & vbCrLf
s_script = s_script & vbTab & vbTab & "NumberOfOrcaCurves = 0" & vbCrLf
' arrCurves is sized for the worst case in which every curve matches. Matching curves are packed
' into its front in their original order, and the ReDim Preserve after the loop trims the unused
' tail. For example, with five curves where items 1 and 4 match, arrCurves(0) and arrCurves(1)
' receive those two, and the array is cut to upper bound 1.
s_script = s_script & vbTab & vbTab & "ReDim arrCurves(UBound(arrAllCurves))" & vbCrLf
s_script = s_script & vbTab & vbTab & "For i=0 To UBound(arrAllCurves) 'cull the Orca3D sections from the list of all curves" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "strObject= arrAllCurves(i)" & vbCrLf
' The match is an exact, case-sensitive comparison of the whole description text, so a curve is
' kept only when its description is exactly this string.
s_script = s_script & vbTab & vbTab & vbTab & "If Rhino.ObjectDescription (strObject)= ""Orca3D section"" Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "NumberOfOrcaCurves = NumberOfOrcaCurves + 1" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "arrCurves(NumberOfOrcaCurves-1)=arrAllCurves(i)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "End If" & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & vbTab & vbTab & "Next " & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "ReDim Preserve arrCurves(NumberOfOrcaCurves-1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "If NumberOfOrcaCurves = 0 Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Rhino.Messagebox ""No Orca3D Sections.""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Exit Sub" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & "ElseIf (intResult = 2) Then 'prompt the user to select the curves to be included" & vbCrLf
' The user picks the curves interactively, using the same object-type filter value 4 as the two
' automatic selections above.
s_script = s_script & vbTab & vbTab & "arrCurves = Rhino.GetObjects (""Select the curves to be included."", 4) " & vbCrLf
s_script = s_script & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & "'arrCurves = Rhino.ObjectsByType (4) 'Select all of the curves in the model" & vbCrLf
s_script = s_script & vbTab & "'ReDim arrCurves(UBound(arrAllCurves))" & vbCrLf
' Every branch above leaves its selection in arrCurves, so this one test covers all three menu
' choices before any array work starts.
s_script = s_script & vbTab & "If IsNull(arrCurves) Then Exit Sub" & vbCrLf
s_script = s_script & "If IsArray(arrCurves) Then" & vbCrLf
' Each category array and each constant-value array gets the full curve count as its size, because
' in the extreme every selected curve could fall into the same category. Only the first
' NumberOfStations, NumberOfButtocks, NumberOfWaterlines or NumberOf3DCurves slots are filled, and
' the later loops run to those counts rather than to UBound.
s_script = s_script & "    ReDim arrStations(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrButtocks(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrWaterlines(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arr3DCurves(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrXvalue(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrYvalue(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrZvalue(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    ReDim arrEndPoints(UBound(arrCurves))" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & "'Find the total number of curves, and the number of each type." & vbCrLf
s_script = s_script & vbTab & vbTab & "'Put the curves into arrays by type, and create arrays with the constant value" & vbCrLf
s_script = s_script & "'of each curve (e.g. X value for the stations), so that the curves can be sorted" & vbCrLf
s_script = s_script & "'into ascending order." & vbCrLf
' NumberOfCurves is incremented at the top of each pass, so NumberOfCurves-1 is the index of
' StrObject within arrCurves. The category branches below rely on this when they copy
' arrCurves(NumberOfCurves-1), which is the same curve as StrObject. Moving the increment further
' down would make them store the wrong curve.
s_script = s_script & "    For Each StrObject In arrCurves 'Adds 1 for each curve selected" & vbCrLf
s_script = s_script & "      NumberOfCurves = NumberOfCurves + 1" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "If Rhino.isCurvePlanar(StrObject) Then" & vbCrLf
s_script = s_script & "        " & vbCrLf
s_script = s_script & "        arrStartPoint = Rhino.CurveStartPoint(StrObject)" & vbCrLf
s_script = s_script & "        " & vbCrLf
' The candidate plane passes through the curve's own start point, so only the curve's orientation
' matters, not its position. A curve in the plane spanned by starboard and up has a constant
' longitudinal coordinate and counts as a station. The tests run station, then buttock, then
' waterline, so a curve lying in two of these planes, such as a straight segment along the up
' direction, is filed as a station.
s_script = s_script & "        arrplane = Rhino.PlaneFromFrame (arrStartPoint, arrYaxis, arrZaxis) 'station plane        " & vbCrLf
s_script = s_script & "        If Rhino.IsCurveInPlane(StrObject, arrplane) Then ' it's a station" & vbCrLf
s_script = s_script & "          'Add curve to station array" & vbCrLf
s_script = s_script & "          NumberOfStations = NumberOfStations + 1 'adds to station number" & vbCrLf
s_script = s_script & "          arrStations(NumberOfStations-1) = arrCurves(NumberOfCurves-1) 'places the curve in the station array" & vbCrLf
' The constant coordinate is read from the start point at index Longl and stored in the station's
' own slot, so arrXvalue(n) describes arrStations(n); the sort below keeps this pairing intact.
s_script = s_script & "          arrXvalue(NumberOfStations-1) =  arrStartPoint(Longl)" & vbCrLf
s_script = s_script & "                     " & vbCrLf
s_script = s_script & "        Else 'check to see if it's a buttock        " & vbCrLf
' The buttock plane is spanned by forward and up through the start point, so such a curve has a
' constant transverse coordinate, which is read at index Trans into arrYvalue at the buttock's
' slot.
s_script = s_script & "          arrplane = Rhino.PlaneFromFrame (arrStartPoint, arrXaxis, arrZaxis) 'buttock plane        " & vbCrLf
s_script = s_script & "          If Rhino.IsCurveInPlane(StrObject, arrplane) Then ' it's a buttock" & vbCrLf
s_script = s_script & "            'Add curve to buttock array" & vbCrLf
s_script = s_script & "            NumberOfButtocks = NumberOfButtocks + 1" & vbCrLf
s_script = s_script & "            arrButtocks(NumberOfButtocks-1) = arrCurves(NumberOfCurves-1)      " & vbCrLf
s_script = s_script & "            arrYvalue(NumberOfButtocks-1) =  arrStartPoint(Trans)" & vbCrLf
s_script = s_script & "                                                  " & vbCrLf
s_script = s_script & "          Else        " & vbCrLf
' The waterline plane is spanned by forward and starboard, which gives a constant vertical
' coordinate, read at index Vert into arrZvalue. A planar curve that fails all three tests, such
' as a tilted section, joins the 3D group and gets no constant value.
s_script = s_script & "            arrplane = Rhino.PlaneFromFrame (arrStartPoint, arrXaxis, arrYaxis)" & vbCrLf
s_script = s_script & "            If Rhino.IsCurveInPlane(StrObject, arrplane) Then ' it's a waterline" & vbCrLf
s_script = s_script & "              'Add curve to waterline array" & vbCrLf
s_script = s_script & "              NumberOfWaterlines = NumberOfWaterlines + 1" & vbCrLf
s_script = s_script & "              arrWaterlines(NumberOfWaterlines-1) = arrCurves(NumberOfCurves-1)" & vbCrLf
s_script = s_script & "              arrZvalue(NumberOfWaterlines-1) =  arrStartPoint(Vert)" & vbCrLf
s_script = s_script & "            Else 'it's planar, but not a station, buttock, or waterline" & vbCrLf
s_script = s_script & "              NumberOf3DCurves = NumberOf3DCurves + 1" & vbCrLf
s_script = s_script & "              arr3DCurves(NumberOf3DCurves-1) = arrCurves(NumberOfCurves-1)          " & vbCrLf
s_script = s_script & "            End If 'check for waterline" & vbCrLf
s_script = s_script & "          End If 'check for buttock" & vbCrLf
s_script = s_script & "        End If 'check for station" & vbCrLf
' Non-planar curves join the same 3D group as the tilted planar ones, and every curve in that
' group is later intersected with the stations for both tables.
s_script = s_script & "      Else ' it's a 3D curve (non-planar)          " & vbCrLf
s_script = s_script & "       NumberOf3DCurves = NumberOf3DCurves + 1" & vbCrLf
s_script = s_script & "       arr3DCurves(NumberOf3DCurves-1) = arrCurves(NumberOfCurves-1)   " & vbCrLf
s_script = s_script & "      End If" & vbCrLf
s_script = s_script & "    Next 'next curve" & vbCrLf
s_script = s_script & "      " & vbCrLf
' The counts are shown before the limits below are tested, so a run that is then refused has
' already displayed the numbers behind the refusal. The box is opened with button style 4, and a
' return value of 7 ends the Sub before any Excel work; Proceed itself is created here on first
' use.
s_script = s_script & "   Proceed = Rhino.MessageBox(""Number of stations selected: "" & NumberOfStations & VbCrLf & ""Number of buttocks selected: "" & NumberOfButtocks & VbCrLf & ""Number of waterlines selected: "" & NumberOfWaterlines & VbCrLf & ""Number of 3D curves selected: "" & NumberOf3DCurves & VbCrLf & VbCrLf &""Create Excel Offset Table?"", 4, ""Orca3D Offset Table"")" & vbCrLf
s_script = s_script & "   If Proceed = 7 Then Exit Sub" & vbCrLf
' At least one station is required because every table row belongs to a station, and at least one
' other curve is required because it is the only source of table columns. Either failure leaves
' successful at False.
s_script = s_script & "  If NumberofStations < 1 Then" & vbCrLf
s_script = s_script & "    Rhino.MessageBox ""Number of Stations must be >=1"",48,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "    Exit Sub" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "  If NumberofButtocks + NumberofWaterlines + Numberof3DCurves < 1 Then" & vbCrLf
s_script = s_script & "    Rhino.MessageBox ""Must have at least one Buttock, Waterline, or 3D Curve"",48,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "    Exit Sub" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
' The limit of 24 keeps every column letter built later with ChrW within A to Z. A table has up to
' 24 curve columns plus two station columns, and the right-hand station column is ChrW(24 + 1 +
' 65) = ChrW(90), which is Z. One more curve would produce ChrW(91), which is not a letter.
s_script = s_script & "  If NumberOfButtocks + NumberOf3DCurves > 24 Then" & vbCrLf
s_script = s_script & "    Rhino.MessageBox ""Number of Buttocks + Number of 3D Curves must not exceed 24"",48,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "    Exit Sub " & vbCrLf
s_script = s_script & "  End If  " & vbCrLf
s_script = s_script & "  If NumberOfWaterlines + NumberOf3DCurves > 24 Then" & vbCrLf
s_script = s_script & "    Rhino.MessageBox ""Number of Waterlines + Number of 3D Curves must not exceed 24"",48,""Orca3D Offset Table""" & vbCrLf
s_script = s_script & "    Exit Sub " & vbCrLf
s_script = s_script & "  End If   " & vbCrLf
s_script = s_script & "   " & vbCrLf
s_script = s_script & "'Now sort the curves" & vbCrLf
' Bubble sort into ascending arrXvalue: pass i moves the largest remaining value to slot i, and
' every swap exchanges the curve id in arrStations too, so the two arrays stay paired. For X
' values 3, 1, 2, the pass with i = 2 gives 1, 3, 2 and then 1, 2, 3, and the pass with i = 1
' changes nothing. With one station, the outer loop runs from 0 down to 1 and makes no pass.
s_script = s_script & "         For i = (NumberOfStations-1) To 1 Step -1" & vbCrLf
s_script = s_script & "            For a = 0 To (i - 1) " & vbCrLf
s_script = s_script & "              If arrXvalue(a) > arrXvalue(a + 1) Then ' If the element is greater than the element following it, exchange the two elements." & vbCrLf
s_script = s_script & "               dblHolder = arrXvalue(a + 1)" & vbCrLf
s_script = s_script & "               arrXvalue(a + 1) = arrXvalue(a)" & vbCrLf
s_script = s_script & "               arrXvalue(a) = dblHolder" & vbCrLf
s_script = s_script & "               " & vbCrLf
s_script = s_script & "               strCurveHolder = arrStations(a + 1)" & vbCrLf
s_script = s_script & "               arrStations(a + 1) = arrStations(a)" & vbCrLf
s_script = s_script & "               arrStations(a) = strCurveHolder" & vbCrLf
s_script = s_script & "              End If" & vbCrLf
s_script = s_script & "            Next" & vbCrLf
s_script = s_script & "         Next" & vbCrLf
' A nonzero count is truthy, so the buttock and waterline sorts are skipped when their group is
' empty. The station sort needs no guard because the check above guarantees at least one station.
s_script = s_script & " If NumberofButtocks Then        " & vbCrLf
s_script = s_script & "         For i = (NumberOfButtocks-1) To 1 Step -1" & vbCrLf
s_script = s_script & "            For a = 0 To (i - 1) " & vbCrLf
s_script = s_script & "              If arrYvalue(a) > arrYvalue(a + 1) Then ' If the element is greater than the element following it, exchange the two elements." & vbCrLf
s_script = s_script & "               dblHolder = arrYvalue(a + 1)" & vbCrLf
s_script = s_script & "               arrYvalue(a + 1) = arrYvalue(a)" & vbCrLf
s_script = s_script & "               arrYvalue(a) = dblHolder" & vbCrLf
s_script = s_script & "               " & vbCrLf
s_script = s_script & "               strCurveHolder = arrButtocks(a + 1)" & vbCrLf
s_script = s_script & "               arrButtocks(a + 1) = arrButtocks(a)" & vbCrLf
s_script = s_script & "               arrButtocks(a) = strCurveHolder" & vbCrLf
s_script = s_script & "              End If" & vbCrLf
s_script = s_script & "            Next" & vbCrLf
s_script = s_script & "         Next" & vbCrLf
s_script = s_script & " End If" & vbCrLf
s_script = s_script & " If NumberofWaterlines Then" & vbCrLf
s_script = s_script & "         For i = (NumberOfWaterlines-1) To 1 Step -1" & vbCrLf
s_script = s_script & "            For a = 0 To (i - 1) " & vbCrLf
s_script = s_script & "              If arrZvalue(a) > arrZvalue(a + 1) Then ' If the element is greater than the element following it, exchange the two elements." & vbCrLf
s_script = s_script & "               dblHolder = arrZvalue(a + 1)" & vbCrLf
s_script = s_script & "               arrZvalue(a + 1) = arrZvalue(a)" & vbCrLf
s_script = s_script & "               arrZvalue(a) = dblHolder" & vbCrLf
s_script = s_script & "               " & vbCrLf
s_script = s_script & "               strCurveHolder = arrWaterlines(a + 1)" & vbCrLf
s_script = s_script & "               arrWaterlines(a + 1) = arrWaterlines(a)" & vbCrLf
s_script = s_script & "               arrWaterlines(a) = strCurveHolder" & vbCrLf
s_script = s_script & "              End If" & vbCrLf
s_script = s_script & "            Next" & vbCrLf
s_script = s_script & "         Next" & vbCrLf
s_script = s_script & " End If" & vbCrLf
s_script = s_script & "        'end of bubble sort" & vbCrLf
s_script = s_script & "'Now find the intersections" & vbCrLf
' Or here is VBScript's bitwise Or on two integer counts, which is nonzero, and so true, whenever
' either count is nonzero; for example, 0 Or 3 gives 3. The buttock table has one column per
' buttock followed by one per 3D curve, so it exists even when there are no buttocks.
s_script = s_script & "If NumberofButtocks Or Numberof3DCurves Then" & vbCrLf
' NumberOfButtockHts(station, column) holds how many intersections were found for that pair.
' ButtockHeights(station, column, n, c) holds the three coordinates of the nth one, with c being 0
' for the station value, 1 for the offset and 2 for the height. The third dimension has upper
' bound 3, so each pair has four intersection slots.
s_script = s_script & "  ReDim NumberOfButtockHts(NumberOfStations-1, NumberOfButtocks+NumberOf3DCurves-1)" & vbCrLf
s_script = s_script & "  ReDim ButtockHeights(NumberOfStations-1, NumberOfButtocks+NumberOf3DCurves-1,3,2)" & vbCrLf
s_script = s_script & "End If" & vbCrLf
s_script = s_script & "If NumberofWaterlines Or Numberof3DCurves Then" & vbCrLf
s_script = s_script & "  ReDim NumberOfWaterlineHB(NumberOfStations-1, NumberOfWaterlines+NumberOf3DCurves-1)" & vbCrLf
s_script = s_script & "  ReDim WLHalfBreadths(NumberOfStations-1, NumberOfWaterlines+NumberOf3DCurves-1,3,2)" & vbCrLf
s_script = s_script & "End If" & vbCrLf
s_script = s_script & " " & vbCrLf
' Stations are visited by their sorted index, so table rows come out in ascending station order.
' Within each station, every buttock and 3D curve feeds the buttock arrays, and every waterline
' and 3D curve feeds the waterline arrays.
s_script = s_script & "    For i = 0 To NumberOfStations-1 Step 1 " & vbCrLf
s_script = s_script & "     If NumberofButtocks Or Numberof3DCurves Then" & vbCrLf
s_script = s_script & "      'get all of the buttock heights" & vbCrLf
s_script = s_script & "      For j = 0 To NumberOfButtocks-1 Step 1 " & vbCrLf
' CurveCurveIntersection returns a two-dimensional array with one row per intersection event, or a
' non-array value when the curves do not meet, and IsArray tells the two apart. Column 1 of each
' row is read as a point array, and its Vert component is the hull height at this station on this
' buttock.
s_script = s_script & "        arrIntersectB = Rhino.CurveCurveIntersection (arrStations(i), arrButtocks(j))" & vbCrLf
s_script = s_script & "        If IsArray(arrIntersectB) Then       " & vbCrLf
' The count comes from the bounds of the first dimension: two events give bounds 0 to 1 and a
' count of 2.
s_script = s_script & "           NumberOfButtockHts(i,j) = (UBound(arrIntersectB,1)-LBound(arrIntersectB,1)+1)" & vbCrLf
s_script = s_script & "           For a = 0 To UBound(arrIntersectB,1)" & vbCrLf
s_script = s_script & "            'orientation 0,1,2" & vbCrLf
' Slots 0 and 1 copy the station value and the buttock offset so that each stored point is
' complete, but only slot 2 is read when the table is printed.
s_script = s_script & "             ButtockHeights(i,j,a,0)=arrXvalue(i)" & vbCrLf
s_script = s_script & "             ButtockHeights(i,j,a,1)=arrYvalue(j)" & vbCrLf
s_script = s_script & "             ButtockHeights(i,j,a,2)=arrIntersectB(a,1)(Vert)             " & vbCrLf
s_script = s_script & "           Next" & vbCrLf
s_script = s_script & "        Else" & vbCrLf
s_script = s_script & "           NumberOfButtockHts(i,j) = 0" & vbCrLf
s_script = s_script & "        End If" & vbCrLf
s_script = s_script & "      Next" & vbCrLf
' 3D curves occupy the columns after the buttocks, so column j maps to arr3DCurves(j -
' NumberOfButtocks); with two buttocks, column 2 is the first 3D curve. The printed table again
' reads only slot 2, the height.
s_script = s_script & "      For j = NumberOfButtocks To NumberOfButtocks + NumberOf3DCurves-1 Step 1 'get the heights of 3D curve intersections" & vbCrLf
s_script = s_script & "              arrIntersectB = Rhino.CurveCurveIntersection (arrStations(i), arr3DCurves(j-NumberOfButtocks))" & vbCrLf
s_script = s_script & "        If IsArray(arrIntersectB) Then       " & vbCrLf
s_script = s_script & "           NumberOfButtockHts(i,j) = (UBound(arrIntersectB,1)-LBound(arrIntersectB,1)+1)" & vbCrLf
s_script = s_script & "           For a = 0 To UBound(arrIntersectB,1)" & vbCrLf
s_script = s_script & "            'orientation 0,1,2            " & vbCrLf
s_script = s_script & "             ButtockHeights(i,j,a,0)=arrXvalue(i)" & vbCrLf
s_script = s_script & "             ButtockHeights(i,j,a,1)=arrYvalue(j)" & vbCrLf
s_script = s_script & "             ButtockHeights(i,j,a,2)=arrIntersectB(a,1)(Vert)             " & vbCrLf
s_script = s_script & "           Next" & vbCrLf
s_script = s_script & "        Else" & vbCrLf
s_script = s_script & "           NumberOfButtockHts(i,j) = 0" & vbCrLf
s_script = s_script & "        End If" & vbCrLf
s_script = s_script & "      Next" & vbCrLf
s_script = s_script & "    End If" & vbCrLf
s_script = s_script & "    If NumberofWaterlines Or Numberof3DCurves Then   " & vbCrLf
s_script = s_script & "      'get all of the waterline half-breadths" & vbCrLf
' Waterline columns follow the same scheme as the buttock ones. The half-breadth is taken from the
' intersection point's Trans component and stored in slot 1, which is the slot the waterline table
' prints; the station value and the waterline height fill slots 0 and 2.
s_script = s_script & "      For k = 0 To NumberOfWaterlines-1 Step 1 'for every station, the intersection point with a waterline is placed in the arrIntersectW array     " & vbCrLf
s_script = s_script & "        arrIntersectW = Rhino.CurveCurveIntersection (arrStations(i), arrWaterlines(k)) " & vbCrLf
s_script = s_script & "        If IsArray(arrIntersectW) Then       " & vbCrLf
s_script = s_script & "           NumberOfWaterlineHB(i,k) = (UBound(arrIntersectW,1)-LBound(arrIntersectW,1)+1)" & vbCrLf
s_script = s_script & "           For a = 0 To UBound(arrIntersectW,1)" & vbCrLf
s_script = s_script & "            'orientation 0,1,2            " & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,0)=arrXvalue(i)" & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,1)=arrIntersectW(a,1)(Trans)" & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,2)=arrZvalue(k)" & vbCrLf
s_script = s_script & "           Next" & vbCrLf
s_script = s_script & "        Else" & vbCrLf
s_script = s_script & "           NumberOfWaterlineHB(i,k) = 0" & vbCrLf
s_script = s_script & "        End If" & vbCrLf
s_script = s_script & "      Next" & vbCrLf
' 3D curves again follow the waterlines, so column k maps to arr3DCurves(k - NumberOfWaterlines).
' The same 3D curve can therefore appear in both tables, with heights in one and half-breadths in
' the other.
s_script = s_script & "      For k = NumberOfWaterlines To NumberOfWaterlines+NumberOf3DCurves-1 Step 1 'for every station, the intersection point with a waterline is placed in the arrIntersectW array     " & vbCrLf
s_script = s_script & "        arrIntersectW = Rhino.CurveCurveIntersection (arrStations(i), arr3DCurves(k-NumberOfWaterlines)) " & vbCrLf
s_script = s_script & "        If IsArray(arrIntersectW) Then       " & vbCrLf
s_script = s_script & "           NumberOfWaterlineHB(i,k) = (UBound(arrIntersectW,1)-LBound(arrIntersectW,1)+1)" & vbCrLf
s_script = s_script & "           For a = 0 To UBound(arrIntersectW,1)" & vbCrLf
s_script = s_script & "            'orientation 0,1,2            " & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,0)=arrXvalue(i)" & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,1)=arrIntersectW(a,1)(Trans)" & vbCrLf
s_script = s_script & "             WLHalfBreadths(i,k,a,2)=arrZvalue(k)" & vbCrLf
s_script = s_script & "           Next" & vbCrLf
s_script = s_script & "        Else" & vbCrLf
s_script = s_script & "           NumberOfWaterlineHB(i,k) = 0" & vbCrLf
s_script = s_script & "        End If" & vbCrLf
s_script = s_script & "      Next" & vbCrLf
s_script = s_script & "     End If" & vbCrLf
s_script = s_script & "    Next" & vbCrLf
s_script = s_script & " If NumberofButtocks Or Numberof3DCurves Then" & vbCrLf
s_script = s_script & "'Now print out a table of Buttock Heights" & vbCrLf
s_script = s_script & "'Find the total number of rows in the table" & vbCrLf
' A station that crosses one curve several times needs several table rows, so each station
' contributes as many rows as its largest intersection count over all columns, and TotalPrintRows
' is their sum. For example, counts of 1, 2, 0 at station 0 and 1, 1, 1 at station 1 give 2 + 1 =
' 3 rows. A station that meets nothing contributes no row.
s_script = s_script & "TotalPrintRows=0" & vbCrLf
s_script = s_script & "For i = 0 To NumberOfStations-1" & vbCrLf
s_script = s_script & "  'Find the max number of buttock intersections at this station; this is the number of print rows for this station" & vbCrLf
s_script = s_script & "     NumberOfPrintRows = NumberOfButtockHts(i,0) 'start with the first buttock" & vbCrLf
s_script = s_script & "  For j=0 To NumberOfButtocks + NumberOf3DCurves - 1" & vbCrLf
s_script = s_script & "    If NumberOfButtockHts(i,j) > NumberOfPrintRows Then NumberOfPrintRows=NumberOfButtockHts(i,j)" & vbCrLf
s_script = s_script & "  Next" & vbCrLf
s_script = s_script & "      TotalPrintRows = TotalPrintRows + NumberOfPrintRows " & vbCrLf
s_script = s_script & "Next" & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & "'Put the data in the ButtockPrint table array" & vbCrLf
s_script = s_script & "'First the Header Row" & vbCrLf
' VBScript upper bounds are inclusive, so this gives TotalPrintRows + 1 rows, row 0 being the
' header followed by the data rows. It also gives NumberOfButtocks + NumberOf3DCurves + 2 columns:
' station, one per curve, and station again. The sheet range this array is written into must keep
' exactly this shape.
s_script = s_script & "ReDim ButtockPrint (TotalPrintRows,NumberOfButtocks + NumberOf3DCurves + 1)  " & vbCrLf
s_script = s_script & "ButtockPrint (0,0) = ""Station""" & vbCrLf
' Buttock columns are headed by their constant offsets, which are already sorted, so the columns
' run from the smallest offset to the largest.
s_script = s_script & "For i = 1 To NumberOfButtocks" & vbCrLf
s_script = s_script & "  ButtockPrint(0,i) = arrYValue(i-1)" & vbCrLf
s_script = s_script & "Next" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "For i=NumberOfButtocks + 1 To NumberOfButtocks + NumberOf3DCurves" & vbCrLf
' A 3D curve column is headed by the object's name when that name compares unequal to Empty, and
' by the word Curve otherwise.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "If Rhino.Objectname(arr3DCurves(i-NumberOfButtocks-1)) <> Empty Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "ButtockPrint(0,i) = Rhino.Objectname(arr3DCurves(i-NumberOfButtocks-1))" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Else" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "ButtockPrint(0,i) = ""Curve""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & "Next " & vbCrLf
s_script = s_script & "ButtockPrint (0,NumberOfButtocks + NumberOf3DCurves + 1) = ""Station""" & vbCrLf
s_script = s_script & "'Now the data rows" & vbCrLf
' PrintRow is the running row index across all stations; it starts at 0 so that the first
' increment lands on row 1, just under the header.
s_script = s_script & "PrintRow=0" & vbCrLf
s_script = s_script & "For i = 0 To NumberOfStations-1" & vbCrLf
' Here each station's row count is recomputed as the largest count over the buttock and 3D curve
' columns, as for TotalPrintRows, and the loop over a then emits that many rows for the station.
s_script = s_script & "  NumberOfPrintRows = NumberOfButtockHts(i,0) 'start with the first buttock" & vbCrLf
s_script = s_script & "  For j=0 To NumberOfButtocks + NumberOf3DCurves - 1" & vbCrLf
s_script = s_script & "    If NumberOfButtockHts(i,j) > NumberOfPrintRows Then NumberOfPrintRows=NumberOfButtockHts(i,j)" & vbCrLf
s_script = s_script & "  Next  " & vbCrLf
' Row a of a station shows each column's a-th intersection, or a blank when that column has fewer.
' For a station at 10 where buttock 0 meets the hull at heights h1 and h2 and buttock 1 only at
' g1, the rows are 10, h1, g1, 10 and then blank, h2, blank, blank.
s_script = s_script & "  For a = 1 To NumberOfPrintRows" & vbCrLf
s_script = s_script & "    PrintRow = PrintRow + 1" & vbCrLf
s_script = s_script & "    If a = 1 Then" & vbCrLf
s_script = s_script & "      ButtockPrint (PrintRow ,0) = ArrXvalue(i) 'put the station value in column 0" & vbCrLf
s_script = s_script & "      Else" & vbCrLf
' The blank is a one-space string rather than an empty one, so a cell written with it is not empty
' once it reaches Excel.
s_script = s_script & "      ButtockPrint (PrintRow ,0) = "" "" 'don't repeat the station value" & vbCrLf
s_script = s_script & "    End If" & vbCrLf
s_script = s_script & "    For j = 0 To NumberOfButtocks + NumberOf3DCurves - 1      " & vbCrLf
s_script = s_script & "     If NumberOfButtockHts(i,j)>=a Then" & vbCrLf
' a counts from 1 while the stored intersection slots count from 0, hence a-1; component 2 is the
' height.
s_script = s_script & "      ButtockPrint (PrintRow,j+1) = (ButtockHeights(i,j,a-1,2))" & vbCrLf
s_script = s_script & "     Else 'This buttock does not have an intersection, so just put in blanks" & vbCrLf
s_script = s_script & "      ButtockPrint (PrintRow,j+1) = "" """ & vbCrLf
s_script = s_script & "     End If" & vbCrLf
s_script = s_script & "    Next 'j" & vbCrLf
s_script = s_script & "    If a = 1 Then" & vbCrLf
s_script = s_script & "      ButtockPrint (PrintRow ,NumberOfButtocks + NumberOf3DCurves + 1) = ArrXvalue(i) 'put the station value in the last column" & vbCrLf
s_script = s_script & "      Else" & vbCrLf
s_script = s_script & "      ButtockPrint (PrintRow ,NumberOfButtocks + NumberOf3DCurves + 1) = "" "" 'don't repeat the station value" & vbCrLf
s_script = s_script & "    End If " & vbCrLf
s_script = s_script & "   'Rhino.MessageBox(""station: "" & i & VbCrLf & ""PrintRow "" & PrintRow & VbCrLf & ""Number of Print Rows for this buttock: "" & NumberOfPrintRows & VbCrLf & ""a: "" & a)    " & vbCrLf
s_script = s_script & "  Next 'a" & vbCrLf
s_script = s_script & "Next 'i" & vbCrLf
s_script = s_script & "End If" & vbCrLf
' The waterline table is built by the same rules as the buttock table, but is headed by the
' waterline heights from arrZValue and filled with half-breadths.
s_script = s_script & " If NumberofWaterlines Or Numberof3DCurves Then" & vbCrLf
s_script = s_script & "'Now print out a table of Waterline Half Breadths" & vbCrLf
s_script = s_script & "'Find the total number of rows in the table" & vbCrLf
s_script = s_script & "TotalPrintRowsWL=0" & vbCrLf
s_script = s_script & "For i = 0 To NumberOfStations-1" & vbCrLf
s_script = s_script & "  'Find the max number of waterline intersections at this station; this is the number of print rows for this station" & vbCrLf
' TotalPrintRowsWL adds up, for each station, the largest count over the waterline and 3D curve
' columns, and the data rows below count over the same columns.
s_script = s_script & "     NumberOfPrintRows = NumberOfWaterlineHB(i,0) 'start with the first waterline" & vbCrLf
s_script = s_script & "  For j=0 To NumberOfWaterlines + NumberOf3DCurves - 1" & vbCrLf
s_script = s_script & "    If NumberOfWaterlineHB(i,j) > NumberOfPrintRows Then NumberOfPrintRows=NumberOfWaterlineHB(i,j)" & vbCrLf
s_script = s_script & "  Next" & vbCrLf
s_script = s_script & "      TotalPrintRowsWL = TotalPrintRowsWL + NumberOfPrintRows " & vbCrLf
s_script = s_script & "Next" & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & "'Put the data in the WaterlinePrint table array" & vbCrLf
s_script = s_script & "'First the Header Row" & vbCrLf
' Sized like ButtockPrint: a header row plus TotalPrintRowsWL data rows, with the waterline and 3D
' columns framed by two station columns.
s_script = s_script & "ReDim WaterlinePrint (TotalPrintRowsWL,NumberOfWaterlines+ NumberOf3DCurves +1)  " & vbCrLf
s_script = s_script & "WaterlinePrint (0,0) = ""Station""" & vbCrLf
s_script = s_script & "For i = 1 To NumberOfWaterlines" & vbCrLf
s_script = s_script & "  WaterlinePrint(0,i) = arrZValue(i-1)" & vbCrLf
s_script = s_script & "Next" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "For i= NumberOfWaterlines +1 To NumberOfWaterlines + NumberOf3DCurves" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "'rhino.messagebox Rhino.Objectname(arr3DCurves(i-NumberOfWaterlines-1))" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "If Rhino.Objectname(arr3DCurves(i-NumberOfWaterlines-1)) <> Empty Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "WaterlinePrint(0,i)= Rhino.Objectname(arr3DCurves(i-NumberOfWaterlines-1))" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Else" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "WaterlinePrint(0,i) = ""Curve""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & "Next" & vbCrLf
s_script = s_script & "WaterlinePrint (0,NumberOfWaterlines+NumberOf3DCurves+1) = ""Station""" & vbCrLf
s_script = s_script & "'Now the data rows" & vbCrLf
s_script = s_script & "PrintRow=0" & vbCrLf
s_script = s_script & "For i = 0 To NumberOfStations-1" & vbCrLf
s_script = s_script & "  NumberOfPrintRows = NumberOfWaterlineHB(i,0) 'start with the first waterline" & vbCrLf
s_script = s_script & "  For j=0 To NumberOfWaterlines + NumberOf3DCurves - 1" & vbCrLf
s_script = s_script & "    If NumberOfWaterlineHB(i,j) > NumberOfPrintRows Then NumberOfPrintRows=NumberOfWaterlineHB(i,j)" & vbCrLf
s_script = s_script & "  Next  " & vbCrLf
s_script = s_script & "  For a = 1 To NumberOfPrintRows" & vbCrLf
s_script = s_script & "    PrintRow = PrintRow + 1" & vbCrLf
s_script = s_script & "    If a = 1 Then" & vbCrLf
s_script = s_script & "      WaterlinePrint (PrintRow ,0) = ArrXvalue(i) 'put the station value in column 0" & vbCrLf
s_script = s_script & "      Else" & vbCrLf
s_script = s_script & "      WaterlinePrint (PrintRow ,0) = "" "" 'don't repeat the station value" & vbCrLf
s_script = s_script & "    End If" & vbCrLf
s_script = s_script & "    For j = 0 To NumberOfWaterlines+ NumberOf3DCurves  - 1      " & vbCrLf
s_script = s_script & "     If NumberOfWaterlineHB(i,j)>=a Then" & vbCrLf
' Component 1 of the stored point is the half-breadth that was read along the Trans axis.
s_script = s_script & "      WaterlinePrint (PrintRow,j+1) = (WLHalfBreadths(i,j,a-1,1))" & vbCrLf
s_script = s_script & "     Else 'This waterline does not have an intersection, so just put in blanks" & vbCrLf
s_script = s_script & "      WaterlinePrint (PrintRow,j+1) = "" """ & vbCrLf
s_script = s_script & "     End If" & vbCrLf
s_script = s_script & "    Next 'j" & vbCrLf
s_script = s_script & "    If a = 1 Then" & vbCrLf
s_script = s_script & "      WaterlinePrint (PrintRow ,NumberOfWaterlines+ NumberOf3DCurves +1) = ArrXvalue(i) 'put the station value in column 0" & vbCrLf
s_script = s_script & "      Else" & vbCrLf
s_script = s_script & "      WaterlinePrint (PrintRow ,NumberOfWaterlines+ NumberOf3DCurves +1) = "" "" 'don't repeat the station value" & vbCrLf
s_script = s_script & "    End If    " & vbCrLf
s_script = s_script & "  Next 'a" & vbCrLf
s_script = s_script & "Next 'i" & vbCrLf
s_script = s_script & "End If" & vbCrLf
s_script = s_script & " " & vbCrLf
s_script = s_script & "'Now Open Excel and put the data into worksheets" & vbCrLf
s_script = s_script & "       ' Launch Excel" & vbCrLf
s_script = s_script & "          Dim app" & vbCrLf
' CreateObject starts Excel through COM automation, and making the application visible lets the
' user watch the sheets being filled. When Excel cannot be started, app holds no object and the
' Sub ends with successful still False.
s_script = s_script & "          Set app = CreateObject(""Excel.Application"") 'how do we check for failure here?" & vbCrLf
s_script = s_script & "          If Not IsObject(app) Then Exit Sub" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "          ' Make it visible" & vbCrLf
s_script = s_script & "          app.Visible = True" & vbCrLf
s_script = s_script & "          'app.ReferenceStyle = -4150 'change to R1C1 format" & vbCrLf
s_script = s_script & " " & vbCrLf
s_script = s_script & "          ' Add a new workbook for the Buttock Heights" & vbCrLf
s_script = s_script & "          Dim wb" & vbCrLf
' One new workbook receives both tables. All later ranges go through wb.ActiveSheet, so the sheet
' selected most recently is the one written to.
s_script = s_script & "          Set wb = app.workbooks.add " & vbCrLf
s_script = s_script & "   If NumberofButtocks Or NumberOf3DCurves Then " & vbCrLf
' TotalPrintRows is nonzero only when some station met some buttock or 3D curve; with no
' intersections, this sheet is left unformatted.
s_script = s_script & "    If TotalPrintRows Then  " & vbCrLf
s_script = s_script & "          wb.Sheets(1).Select  'i.e. ""Sheet1"" in English or ""Hoja1"" in Spanish" & vbCrLf
s_script = s_script & "          wb.Sheets(1).Name = ""Buttock Heights""" & vbCrLf
s_script = s_script & "          'Declare a range object for the header" & vbCrLf
s_script = s_script & "          Dim headerrng" & vbCrLf
' Row 1, across the full table width from station column to station column, becomes one merged
' title cell.
s_script = s_script & "          Set headerrng = wb.Activesheet.Range(""A1"").Resize(1,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "          headerrng.merge" & vbCrLf
s_script = s_script & "          headerrng.value = ""BUTTOCK HEIGHTS""" & vbCrLf
s_script = s_script & "          headerrng.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "          headerrng.Font.Bold = True" & vbCrLf
s_script = s_script & "          Dim StaColumn1" & vbCrLf
' Resize(TotalPrintRows + 2, 1) from A2 covers label row 2, header row 3 and the data rows from 4
' onward, so the station columns are styled over the whole body below the title.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set StaColumn1 = wb.Activesheet.Range(""A2"").Resize(TotalPrintRows+2,1)" & vbCrLf
s_script = s_script & "          StaColumn1.Font.Bold = True " & vbCrLf
s_script = s_script & "          StaColumn1.HorizontalAlignment = -4108         " & vbCrLf
s_script = s_script & "          Dim StaColumn2" & vbCrLf
' Column letters come from ChrW(65 + offset), where A is offset 0, and the right-hand station
' column has offset NumberOfButtocks + NumberOf3DCurves + 1. With three curve columns, that is
' ChrW(69), column E.
s_script = s_script & "          ColumnLetter = ChrW(NumberOfButtocks + NumberOf3DCurves + 1 + 65)" & vbCrLf
s_script = s_script & "          ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set StaColumn2 = wb.Activesheet.Range(ColumnLetter).Resize(TotalPrintRows+2,1)" & vbCrLf
s_script = s_script & "          StaColumn2.Font.Bold = True" & vbCrLf
s_script = s_script & "          StaColumn2.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "          Dim ButtockRow" & vbCrLf
s_script = s_script & "          Set ButtockRow = wb.Activesheet.Range(""B2"").Resize(2, NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "ButtockRow.Font.Bold = True " & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Dim buttocklabelrng" & vbCrLf
' Assigning one value to a multi-cell range fills every cell, so row 2 reads Buttock over all
' curve columns; the 3D columns are then relabelled below.
s_script = s_script & "          Set buttocklabelrng = wb.Activesheet.Range(""B2"").Resize(1,NumberOfButtocks+NumberOf3DCurves)" & vbCrLf
s_script = s_script & "          buttocklabelrng.value = ""Buttock""" & vbCrLf
s_script = s_script & "          buttocklabelrng.HorizontalAlignment = -4108" & vbCrLf
' Each 3D curve's column is found at offset NumberOfButtocks + i from A; with two buttocks, i = 1
' gives ChrW(68), column D. A named curve has its row-2 label cleared, because row 3 carries the
' name, and the name cell is centred. An unnamed curve gets 3D in row 2, above the word Curve in
' row 3.
s_script = s_script & "          If NumberOf3DCurves Then " & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "Dim buttocklabelrng2" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "For i=1 To NumberOf3DCurves" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "If Rhino.Objectname(arr3DCurves(i-1)) <> Empty Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfButtocks + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set buttocklabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
' The doubled quotes leave an empty string literal in the script, which clears the Buttock text
' from that cell.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "buttocklabelrng2.value = """"" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "'go down one row, and set the cell to center the text" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfButtocks + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""3""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set buttocklabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "buttocklabelrng2.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Else" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfButtocks + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set buttocklabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "buttocklabelrng2.value = ""3D""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "Next" & vbTab & vbTab & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & "          End If" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          'border formatting" & vbCrLf
s_script = s_script & "          Dim UnderScorerng" & vbCrLf
' Row 3 holds the header values from ButtockPrint, and this range spans it across the full table
' width to style one of its border edges.
s_script = s_script & "          Set UnderScorerng = wb.Activesheet.Range(""A3"").Resize(1,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "          UnderScorerng.Borders(9).linestyle = -4119" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Dim Totalrng" & vbCrLf
' Totalrng spans title, labels, header and data, rows 1 through TotalPrintRows + 3, so the styles
' for Borders 7 through 10 are applied to the whole table at once. The later line-style settings
' on headerrng, StaColumn1 and StaColumn2 then change single edges within it.
s_script = s_script & "          Set Totalrng = wb.Activesheet.Range(""A1"").Resize(TotalPrintRows+3,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "          Totalrng.Borders(7).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng.Borders(7).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng.Borders(8).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng.Borders(8).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng.Borders(10).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng.Borders(10).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          headerrng.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "          headerrng.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          StaColumn1.Borders(10).linestyle = -4119" & vbCrLf
s_script = s_script & "          StaColumn2.Borders(7).linestyle = -4119" & vbCrLf
s_script = s_script & "          'end of border formatting" & vbCrLf
s_script = s_script & "                      " & vbCrLf
s_script = s_script & "          ' Declare a range object to hold our data" & vbCrLf
s_script = s_script & "          Dim rng" & vbCrLf
' The target starts at A3, the header row, and has TotalPrintRows + 1 rows and curve count + 2
' columns, matching ButtockPrint's bounds. If the two shapes drift apart, values are cut off or
' the extra cells show #N/A.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set rng = wb.Activesheet.Range(""A3"").Resize(TotalPrintRows+1,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "          ' Now assign them all in one shot..." & vbCrLf
' Assigning the whole 2D array to Value writes every cell in one COM call instead of one call per
' cell. The 0.000 format then shows numbers to three decimals, while text cells such as Station
' and the single-space blanks stay as text.
s_script = s_script & "          rng.value = ButtockPrint" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "rng.NumberFormat = ""0.000""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "'auto fits the two title rows of the buttock table" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Dim autorng" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set autorng = wb.Activesheet.Range(""A2"").Resize(2,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "autorng.Columns.AutoFit" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "'Shade every other row" & vbCrLf
s_script = s_script & "          Startcol = ""A""" & vbCrLf
s_script = s_script & "          Endcol = ChrW(NumberOfButtocks+ NumberOf3DCurves  + 1 + 65)" & vbCrLf
' Rows 4, 6, 8 and so on, up to the last data row at TotalPrintRows + 3, are shaded, starting with
' the first data row. With five data rows, that is rows 4, 6 and 8, each addressed as a range such
' as A4:E4.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "For i=4 To TotalPrintRows + 3 Step 2" & vbCrLf
s_script = s_script & "           shaderange = Startcol & i &"":""&Endcol & i" & vbCrLf
s_script = s_script & "           wb.ActiveSheet.Range(shaderange).Interior.ColorIndex = 15" & vbCrLf
s_script = s_script & "          Next" & vbCrLf
' Six inserts at A1 push the whole table down six rows, leaving rows 1 to 6 free for the title
' block, so the title merged earlier in row 1 ends up in row 7. These inserts act on the active
' sheet and sit inside the buttock-table tests, so only a written buttock sheet gets them.
s_script = s_script & "    Dim extrarows" & vbCrLf
s_script = s_script & "    Set extrarows = wb.ActiveSheet.Range(""A1"")" & vbCrLf
s_script = s_script & "    'add in the new rows on top" & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows.EntireRow.Insert" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    'create the borders of the new rows" & vbCrLf
s_script = s_script & "    Dim Newheaderrng" & vbCrLf
' The new row-1 title spans the same width as the buttock table, so the title block lines up with
' the table beneath it.
s_script = s_script & "    Set Newheaderrng = wb.Activesheet.Range(""A1"").Resize(1,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "    Newheaderrng.merge" & vbCrLf
s_script = s_script & "    Newheaderrng.value = ""TABLE OF OFFSETS""" & vbCrLf
s_script = s_script & "    Newheaderrng.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "    Newheaderrng.Font.Bold = True" & vbCrLf
s_script = s_script & "    Newheaderrng.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "    Newheaderrng.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & "    Dim Newborderrng" & vbCrLf
' Newborderrng covers the six inserted rows at the table's width and receives the same styling for
' Borders 7, 8 and 10 as the table below it.
s_script = s_script & "    Set Newborderrng = wb.Activesheet.Range(""A1"").Resize(6,NumberOfButtocks+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(7).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(7).Weight = 4" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(8).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(8).Weight = 4" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(10).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng.Borders(10).Weight = 4" & vbCrLf
s_script = s_script & "   " & vbCrLf
s_script = s_script & "    'Prints the file name, units, and absolute tolerance for the buttock table" & vbCrLf
s_script = s_script & "    Dim PrintfileNamerng" & vbCrLf
' The block lists the model's document name, its unit system name and its absolute tolerance, with
' labels in column A and values in column D, in rows 3 to 5 of the inserted space.
s_script = s_script & "    Set PrintfileNamerng = wb.ActiveSheet.Range(""A3"")" & vbCrLf
s_script = s_script & "    PrintfileNamerng.value = ""File Name:""" & vbCrLf
s_script = s_script & "    PrintfileNamerng.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintfileNamerng2" & vbCrLf
s_script = s_script & "    Set PrintfileNamerng2 = wb.ActiveSheet.Range(""D3"")" & vbCrLf
s_script = s_script & "    PrintfileNamerng2.value = Rhino.DocumentName ()" & vbCrLf
s_script = s_script & " " & vbCrLf
s_script = s_script & "    Dim PrintUnitrng" & vbCrLf
s_script = s_script & "    Set PrintUnitrng = wb.ActiveSheet.Range(""A4"")" & vbCrLf
s_script = s_script & "    PrintUnitrng.value = ""Units:""" & vbCrLf
s_script = s_script & "    PrintUnitrng.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintUnitrng2" & vbCrLf
s_script = s_script & "    Set PrintUnitrng2 = wb.ActiveSheet.Range(""D4"")" & vbCrLf
s_script = s_script & "    PrintUnitrng2.value = Rhino.UnitSystemName (True , False , False)" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintTolerancerng" & vbCrLf
s_script = s_script & "    Set PrintTolerancerng = wb.ActiveSheet.Range(""A5"")" & vbCrLf
s_script = s_script & "    PrintTolerancerng.value = ""Absolute Tolerance:""" & vbCrLf
s_script = s_script & "    PrintTolerancerng.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintTolerancerng2" & vbCrLf
s_script = s_script & "    Set PrintTolerancerng2 = wb.ActiveSheet.Range(""D5"")" & vbCrLf
s_script = s_script & "    PrintTolerancerng2.value = Rhino.UnitAbsoluteTolerance ()" & vbCrLf
s_script = s_script & "    PrintTolerancerng2.HorizontalAlignment = -4131" & vbCrLf
s_script = s_script & "    End If" & vbCrLf
s_script = s_script & "    End If" & vbCrLf
s_script = s_script & "    " & vbCrLf
' The waterline sheet repeats the buttock sheet's layout, using TotalPrintRowsWL, WaterlinePrint
' and the waterline plus 3D column count. The two blocks share no code, so a layout change must be
' made in both.
s_script = s_script & "  If NumberofWaterlines Or Numberof3DCurves Then " & vbCrLf
s_script = s_script & "     If TotalPrintRowsWL Then        " & vbCrLf
s_script = s_script & "        'Switch to a new worksheet for the WL Half Breadths" & vbCrLf
' Selecting Sheets(2) makes it the active sheet, and that is the sheet every wb.ActiveSheet range
' below writes to.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & " wb.Sheets(2).Select  'i.e. ""Sheet2"" in English or ""Hoja2"" in Spanish" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & " wb.Sheets(2).Name = ""WL Half-Breadths"" " & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "'Declare a range object for the header" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & "          Dim headerrng2" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set headerrng2 = wb.Activesheet.Range(""A1"").Resize(1,NumberOfWaterlines+ NumberOf3DCurves +2)" & vbCrLf
s_script = s_script & "          headerrng2.merge" & vbCrLf
s_script = s_script & "          headerrng2.value = ""WATERLINE HALF-BREADTHS""" & vbCrLf
s_script = s_script & "          headerrng2.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "          headerrng2.Font.Bold = True" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Dim StaColumn3" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set StaColumn3 = wb.Activesheet.Range(""A2"").Resize(TotalPrintRowsWL+2,1)" & vbCrLf
s_script = s_script & "          StaColumn3.Font.Bold = True" & vbCrLf
s_script = s_script & "          StaColumn3.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "          Dim StaColumn4" & vbCrLf
' The right-hand station column letter for the waterline table lies at offset NumberOfWaterlines +
' NumberOf3DCurves + 1 from A.
s_script = s_script & "          ColumnLetter = ChrW(NumberOfWaterlines+ NumberOf3DCurves  + 1 + 65)" & vbCrLf
s_script = s_script & "          ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set StaColumn4 = wb.Activesheet.Range(ColumnLetter).Resize(TotalPrintRowsWL+2,1)" & vbCrLf
s_script = s_script & "          StaColumn4.Font.Bold = True" & vbCrLf
s_script = s_script & "          StaColumn4.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "          Dim WLRow" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set WLRow = wb.Activesheet.Range(""B2"").Resize(2, NumberOfWaterlines+ NumberOf3DCurves +2)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "WLRow.Font.Bold = True" & vbCrLf
s_script = s_script & " " & vbCrLf
s_script = s_script & "          Dim wllabelrng" & vbCrLf
' Row 2 reads Waterline across all curve columns before the named and unnamed 3D columns are
' relabelled, as on the buttock sheet.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set wllabelrng = wb.Activesheet.Range(""B2"").Resize(1,NumberOfWaterlines+Numberof3DCurves)" & vbCrLf
s_script = s_script & "          wllabelrng.value = ""Waterline""" & vbCrLf
s_script = s_script & "          wllabelrng.HorizontalAlignment = -4108 " & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "If NumberOf3DCurves Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "Dim wllabelrng2" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "For i=1 To NumberOf3DCurves" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "If Rhino.Objectname(arr3DCurves(i-1)) <> Empty Then" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfWaterlines + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set wllabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "wllabelrng2.value = """"" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "'go down one row, and set the cell to center the text" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfWaterlines + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""3""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set wllabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "wllabelrng2.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Else" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ChrW(i + NumberOfWaterlines + 65)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "ColumnLetter = ColumnLetter&""2""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Set wllabelrng2 = wb.Activesheet.Range(ColumnLetter).Resize(1,1)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "wllabelrng2.value = ""3D""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "End If" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbTab & "Next" & vbCrLf
s_script = s_script & "          End If" & vbCrLf
s_script = s_script & "           " & vbCrLf
s_script = s_script & "          'border formatting" & vbCrLf
s_script = s_script & "          Dim UnderScorerng2" & vbCrLf
s_script = s_script & "          Set UnderScorerng2 = wb.Activesheet.Range(""A3"").Resize(1,NumberOfWaterlines+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "          UnderScorerng2.Borders(9).linestyle = -4119" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Dim Totalrng2" & vbCrLf
' Totalrng2 covers rows 1 through TotalPrintRowsWL + 3, the whole waterline table, so the border
' styles below reach title, labels, header and data together.
s_script = s_script & "          Set Totalrng2 = wb.Activesheet.Range(""A1"").Resize(TotalPrintRowsWL+3,NumberOfWaterlines+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "          Totalrng2.Borders(7).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng2.Borders(7).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng2.Borders(8).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng2.Borders(8).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng2.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng2.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          Totalrng2.Borders(10).linestyle = 1" & vbCrLf
s_script = s_script & "          Totalrng2.Borders(10).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          headerrng2.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "          headerrng2.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          StaColumn3.Borders(10).linestyle = -4119" & vbCrLf
s_script = s_script & "          StaColumn4.Borders(7).linestyle = -4119" & vbCrLf
s_script = s_script & "          'end of border formatting" & vbCrLf
s_script = s_script & "                       " & vbCrLf
s_script = s_script & "          ' Declare a range object to hold our data" & vbCrLf
s_script = s_script & "          Dim rng2" & vbCrLf
' The same shape rule holds as on the buttock sheet: TotalPrintRowsWL + 1 rows from A3, matching
' the bounds of WaterlinePrint.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set rng2 = wb.Activesheet.Range(""A3"").Resize(TotalPrintRowsWL+1,NumberOfWaterlines+ NumberOf3DCurves +2)" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "          ' Now assign them all in one shot..." & vbCrLf
s_script = s_script & "          rng2.value = WaterlinePrint" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "rng2.NumberFormat = ""0.000""" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "'auto fits the two title rows of the waterline table" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Dim autorng2" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "Set autorng2 = wb.Activesheet.Range(""A2"").Resize(2,NumberOfWaterlines+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "autorng2.Columns.AutoFit" & vbCrLf
s_script = s_script & "          " & vbCrLf
s_script = s_script & "          'Shade every other row" & vbCrLf
s_script = s_script & "          Startcol = ""A""" & vbCrLf
s_script = s_script & "          Endcol = ChrW(NumberOfWaterlines+ NumberOf3DCurves  + 1 + 65)" & vbCrLf
' The same alternating data rows are shaded as on the buttock sheet, starting at row 4.
s_script = s_script & vbTab & vbTab & vbTab & vbTab & "For i=4 To TotalPrintRowsWL + 3 Step 2" & vbCrLf
s_script = s_script & "           shaderange = Startcol & i &"":""&Endcol & i" & vbCrLf
s_script = s_script & "           wb.ActiveSheet.Range(shaderange).Interior.ColorIndex = 15" & vbCrLf
s_script = s_script & "          Next" & vbCrLf
' These six inserts act on the active sheet, sheet 2, and sit inside the waterline-table tests
' that selected it.
s_script = s_script & "Dim extrarows2" & vbCrLf
s_script = s_script & "    Set extrarows2 = wb.ActiveSheet.Range(""A1"")" & vbCrLf
s_script = s_script & "    'add in the new rows on top" & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    extrarows2.EntireRow.Insert" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    'create the borders of the new rows" & vbCrLf
s_script = s_script & "    Dim Newheaderrng2" & vbCrLf
s_script = s_script & "    Set Newheaderrng2 = wb.Activesheet.Range(""A1"").Resize(1,NumberOfWaterlines+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "    Newheaderrng2.merge" & vbCrLf
s_script = s_script & "    Newheaderrng2.value = ""TABLE OF OFFSETS""" & vbCrLf
s_script = s_script & "    Newheaderrng2.HorizontalAlignment = -4108" & vbCrLf
s_script = s_script & "    Newheaderrng2.Font.Bold = True" & vbCrLf
s_script = s_script & "    Newheaderrng2.Borders(9).linestyle = 1" & vbCrLf
s_script = s_script & "    Newheaderrng2.Borders(9).Weight = 4" & vbCrLf
s_script = s_script & "  " & vbCrLf
s_script = s_script & "    Dim Newborderrng2" & vbCrLf
s_script = s_script & "    Set Newborderrng2 = wb.Activesheet.Range(""A1"").Resize(6,NumberOfWaterlines+NumberOf3DCurves+2)" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(7).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(7).Weight = 4" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(8).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(8).Weight = 4" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(10).linestyle = 1" & vbCrLf
s_script = s_script & "    Newborderrng2.Borders(10).Weight = 4" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    'Prints the file name, units, and absolute tolerance for the waterline table" & vbCrLf
s_script = s_script & "    Dim PrintfileNamerng3" & vbCrLf
s_script = s_script & "    Set PrintfileNamerng3 = wb.ActiveSheet.Range(""A3"")" & vbCrLf
s_script = s_script & "    PrintfileNamerng3.value = ""File Name:""" & vbCrLf
s_script = s_script & "    PrintfileNamerng3.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintfileNamerng4" & vbCrLf
s_script = s_script & "    Set PrintfileNamerng4 = wb.ActiveSheet.Range(""D3"")" & vbCrLf
s_script = s_script & "    PrintfileNamerng4.value = Rhino.DocumentName ()" & vbCrLf
s_script = s_script & " " & vbCrLf
s_script = s_script & "    Dim PrintUnitrng3" & vbCrLf
s_script = s_script & "    Set PrintUnitrng3 = wb.ActiveSheet.Range(""A4"")" & vbCrLf
s_script = s_script & "    PrintUnitrng3.value = ""Units:""" & vbCrLf
s_script = s_script & "    PrintUnitrng3.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintUnitrng4" & vbCrLf
s_script = s_script & "    Set PrintUnitrng4 = wb.ActiveSheet.Range(""D4"")" & vbCrLf
s_script = s_script & "    PrintUnitrng4.value = Rhino.UnitSystemName (True , False , False)" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintTolerancerng3" & vbCrLf
s_script = s_script & "    Set PrintTolerancerng3 = wb.ActiveSheet.Range(""A5"")" & vbCrLf
s_script = s_script & "    PrintTolerancerng3.value = ""Absolute Tolerance:""" & vbCrLf
s_script = s_script & "    PrintTolerancerng3.Font.Bold = True" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "    Dim PrintTolerancerng4" & vbCrLf
s_script = s_script & "    Set PrintTolerancerng4 = wb.ActiveSheet.Range(""D5"")" & vbCrLf
s_script = s_script & "    PrintTolerancerng4.value = Rhino.UnitAbsoluteTolerance ()" & vbCrLf
s_script = s_script & "    PrintTolerancerng4.HorizontalAlignment = -4131" & vbCrLf
s_script = s_script & "      End If" & vbCrLf
s_script = s_script & " End If" & vbCrLf
s_script = s_script & "'Delete any empty worksheets" & vbCrLf
s_script = s_script & "Dim sh " & vbCrLf
' Any sheet with no non-empty cell, such as a default sheet that received neither table, is
' deleted. DisplayAlerts is switched off only around Delete, so Excel does not stop for a
' confirmation prompt, and it is switched back on straight after.
s_script = s_script & "    For Each sh In wb.Worksheets" & vbCrLf
s_script = s_script & "      If App.WorksheetFunction.CountA(sh.Cells) = 0 Then" & vbCrLf
s_script = s_script & "        App.DisplayAlerts = False" & vbCrLf
s_script = s_script & "        sh.Delete" & vbCrLf
s_script = s_script & "        App.DisplayAlerts = True" & vbCrLf
s_script = s_script & "      End If" & vbCrLf
s_script = s_script & "    Next" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "'Give the user control of Excel" & vbCrLf
' With UserControl set to True, Excel stays open after the script ends and releases its reference
' to app, leaving the workbook for the user to save or close.
s_script = s_script & "app.UserControl = True " & vbCrLf
s_script = s_script & " " & vbCrLf
' This line is reached only when no earlier Exit Sub was taken, so the caller shows the completion
' message only for runs that got this far.
s_script = s_script & vbTab & vbTab & "successful=True" & vbCrLf
s_script = s_script & vbTab & vbTab & vbCrLf
s_script = s_script & vbTab & vbTab & vbCrLf
s_script = s_script & "End If " & vbCrLf
s_script = s_script & "  Else" & vbCrLf
s_script = s_script & "    successful = False" & vbCrLf
s_script = s_script & "    Rhino.MessageBox ""Orca3D Plug-in Not Found"", 48, ""Offset Table Error""" & vbCrLf
s_script = s_script & "  End If" & vbCrLf
s_script = s_script & "    " & vbCrLf
s_script = s_script & "End Sub" & vbCrLf
' The closing parenthesis ends the inline script that the -_RunScript ( prefix opened at the start
' of the string.
s_script = s_script & ")"

    ' RunScript receives the whole macro text at once, with 0 as its second argument. Its result
    ' is not examined, so the outcome of the script is shown only through the script's own message
    ' boxes.
    RhUtil.RhinoApp().RunScript(s_script, 0)
    
    ' This is returned whatever the script did, so Rhino records the command as successful on
    ' every run.
    Return IRhinoCommand.result.success

  End Function

End Class
