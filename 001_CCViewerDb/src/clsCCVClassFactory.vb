''' <summary>
''' Handed out by clsCCVDB.ClassFactory; no member of it is called yet.
''' </summary>
Public Class clsCCVClassFactory
End Class

''' <summary>
''' Held by clsCCVDB.ChartTable; no member of it is called yet.
''' </summary>
Public Class clsCCVChartTable
End Class

''' <summary>
''' The COM interface through which a script host asks whether clsCCVDB is safe for scripting.
''' </summary>
<Runtime.InteropServices.ComImport, Runtime.InteropServices.Guid("CB5BDC81-93C1-11CF-8F20-00805F2CD064"),
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)>
Public Interface IObjectSafety
  <Runtime.InteropServices.PreserveSig>
  Function GetInterfaceSafetyOptions(ByRef iid As Guid, ByRef pdwSupportedOptions As Integer, ByRef pdwEnabledOptions As Integer) As Integer
  <Runtime.InteropServices.PreserveSig>
  Function SetInterfaceSafetyOptions(ByRef iid As Guid, ByVal dwOptionSetMask As Integer, ByVal dwEnabledOptions As Integer) As Integer
End Interface
