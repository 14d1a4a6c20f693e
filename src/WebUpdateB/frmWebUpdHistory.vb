Namespace WebUpdateB
'アップデートログ（strctUpdateLog）の一覧
Public Class frmWebUpdHistory

    ''' <summary>
    ''' Copies strctUpdateLog into a one-table DataSet in the array's existing order and binds it to
    ''' dgHistory; when the log is Nothing the grid gets the empty table.
    ''' </summary>
    Private Sub frmWebUpdHistory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DataSet1 As New DataSet("DS_WebUpdateLog")
        Dim dt As DataTable = DataSet1.Tables.Add("WebUpdateLog")
        Dim i As Integer
        Dim sPriority As String

        dt.Columns.Add("更新日時", GetType(String))
        dt.Columns.Add("ファイル名", GetType(String))
        dt.Columns.Add("内容", GetType(String))
        dt.Columns.Add("重要度", GetType(String))
        dt.Columns.Add("日付", GetType(String))

        If strctUpdateLog IsNot Nothing Then
            For i = 0 To UBound(strctUpdateLog)
                With strctUpdateLog(i)
                    sPriority = ""
                    ' Priorities 1 to 4 index pb_sPriorityText from 0, so 2 shows 重要; any other
                    ' value leaves the column empty instead of going out of range.
                    If 1 <= .iPriority And .iPriority <= 4 Then
                        sPriority = pb_sPriorityText(.iPriority - 1)
                    End If
                    ' Both dates are turned into strings here, so the grid shows and sorts them as
                    ' text.
                    dt.Rows.Add(New Object() {Format(.dUpdDate, "yyyy/MM/dd HH:mm:ss"), .sFileName, .sText, _
                        sPriority, Format(.dDate, "yyyy/MM/dd")})
                End With
            Next
        End If
        dgHistory.SetDataBinding(DataSet1, "WebUpdateLog")
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
