''' <summary>
''' The loader of this compiled RhinoScript command plug-in: it hands each script library file that
''' the plug-in carries as an embedded .rvb resource to Rhino, so its procedures are defined before
''' the command's script runs, and returns whether all of them loaded.
''' </summary>
Public Class LibraryLoader_ebb1d407_d813_4499_949a_2b5c412d026a

  Public Shared Function LoadLibraries() As Boolean
    Dim plugIn As System.Reflection.Assembly = GetType(LibraryLoader_ebb1d407_d813_4499_949a_2b5c412d026a).Assembly
    LoadLibraries = True
    For Each name As String In plugIn.GetManifestResourceNames()
      If name.EndsWith(".rvb", StringComparison.OrdinalIgnoreCase) Then
        Using reader As New System.IO.StreamReader(plugIn.GetManifestResourceStream(name))
          If Not RhUtil.RhinoApp().RunScript("! -_RunScript (" & vbCrLf & reader.ReadToEnd() & vbCrLf & ")", 0) Then LoadLibraries = False
        End Using
      End If
    Next
  End Function

End Class
