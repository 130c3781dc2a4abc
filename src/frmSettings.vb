''' <summary>
''' The legend's values, read by CreateLegend. The one SettingsForm lives for the whole run.
''' </summary>
Public Class frmSettings
End Class
