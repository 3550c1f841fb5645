''' <summary>
''' The plug-in class that Rhino creates when it loads Orca3DOffsetTable.rhp; its GUID and name are
''' the ones the installer registers for this plug-in.
''' </summary>
<System.Runtime.InteropServices.Guid("ebb1d407-d813-4499-949a-2b5c412d026a")> _
Public Class Orca3DOffsetTablePlugIn : Inherits MRhinoUtilityPlugIn

  Public Overrides Function PlugInID() As System.Guid
    Return New System.Guid("{ebb1d407-d813-4499-949a-2b5c412d026a}")
  End Function

  Public Overrides Function PlugInName() As String
    Return "Orca3DOffsetTable"
  End Function

End Class
