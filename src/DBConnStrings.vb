''' <summary>
''' The type of Main.g_ConnStrings; the library itself keeps its strings in clsCon.consql.
''' </summary>
Public Class DBConnStrings
End Class
