' Restricts a From/To pair of date pickers to one side of the GST start date, chosen by GstPeriod.
' After GST, the range runs from Gv_GSTStartDt up to the widest picker maximum; before GST, from
' the widest minimum up to the day before that start.
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.DBNull
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class GST
    Enum GstPeriod
        BeforeGST
        AfterGST
    End Enum
    Public Shared GV_MaximumDTPCtrlDt As Date = #12/30/9998#
    Public Shared GV_MinimumDTPCtrlDt As Date = #1/1/1753#
    Public Shared Gv_GSTStartDt As Date = #07/01/2017#

    Public Shared Sub SetGSTMinMaxDatesDTP(ByVal Mode As GstPeriod, ByRef FromDateTimePickerCtrl As DateTimePicker, _
                                           ByRef ToDateTimePickerCtrl As DateTimePicker)
        ' Widening the far limit first means switching modes never leaves MinDate above MaxDate,
        ' which DateTimePicker rejects.
        If Mode = GstPeriod.AfterGST Then
            FromDateTimePickerCtrl.MaxDate = GV_MaximumDTPCtrlDt
            ToDateTimePickerCtrl.MaxDate = GV_MaximumDTPCtrlDt
            FromDateTimePickerCtrl.MinDate = Gv_GSTStartDt
            ToDateTimePickerCtrl.MinDate = Gv_GSTStartDt
        ElseIf Mode = GstPeriod.BeforeGST Then
            FromDateTimePickerCtrl.MinDate = GV_MinimumDTPCtrlDt
            ToDateTimePickerCtrl.MinDate = GV_MinimumDTPCtrlDt
            FromDateTimePickerCtrl.MaxDate = Gv_GSTStartDt.AddDays(-1)
            ToDateTimePickerCtrl.MaxDate = Gv_GSTStartDt.AddDays(-1)
        End If
    End Sub
End Class
