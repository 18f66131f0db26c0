''' <summary>
''' Holds state shared across the program: connection strings, and connection, command, adapter and
''' reader objects typed as Object so any provider's class fits. It also holds flags such as
''' BlnShowPaymentInfo, which CheckPaymentInfoRule6288 sets from the shared reader dr.
''' </summary>
Public Module Main

    Public g_ConnStrings As DBConnStrings
    Public cnn = New Object
    Public cnnHospital = New Object
    Public cnnPayroll = New Object
    Public cnnFA = New Object
    Public cmd = New Object
    Public ada = New Object
    Public dr As Object
    Public dset As New Data.DataSet
    Public DbType As Integer
    Public Gv_IsLogout As Boolean = False
    Public Gv_LogoutTime As Double = 0
    Public Gv_LogoutFileName As String = ""
    Public PostMsgTime_FrmClient As Double = 0
    Public BlnPostMsgOnClient As Boolean = False
    Public cnnLIS = New Object
    Public CnnTimeOut As Integer = 600
    Public cnnPharma = New Object
    Public BlnShowPaymentInfo As Boolean = False
End Module
