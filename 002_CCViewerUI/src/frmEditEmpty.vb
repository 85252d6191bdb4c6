''' <summary>
''' An empty OK/Cancel dialog: callers put their editor control into the panel named "panel".
''' </summary>
Public Class frmEditEmpty
End Class
