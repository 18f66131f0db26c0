' Stand-in for Microsoft.VisualBasic's GetSetting, which under Mono matches value names with their
' case (the Windows registry does not): SetReg writes "save" where SetRights reads "Save".
' It reads the same place in the registry that Mono's SaveSetting writes.
Public Module RegistrySettings
    Public Function GetSetting(ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal [Default] As String = "") As String
        Using k As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\" & AppName & "\" & Section)
            If k IsNot Nothing Then
                For Each name As String In k.GetValueNames()
                    If String.Compare(name, Key, True) = 0 Then Return CStr(k.GetValue(name))
                Next
            End If
        End Using
        Return [Default]
    End Function
End Module
