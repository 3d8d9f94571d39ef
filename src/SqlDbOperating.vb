Namespace Global.SqlDB
    Public Class SqlDbOperating
        ''' <summary>
        ''' The open project database; the caller sets it to the DbClass it hands to SJProject.
        ''' </summary>
        Public Shared g_db As DbClass

        ''' <summary>
        ''' Works only through the shared g_db, so the caller must set it first, as Program does
        ''' before SJProject.
        ''' </summary>
        Public Class DBOperationClass
            '把规则中某类构件的计算项目oldName改名为newName
            Public Shared Sub SjCountName(ByVal typeName As String, ByVal oldName As String, ByVal newName As String)
                Dim sqlList As New List(Of String)
                ' The first two tables reach the class through pid directly, while
                ' pub_cpt_item_detail goes one level further through the pid of pub_cpt_item. For
                ' example, type 人工挖孔灌注桩 is class 112, which owns item 20, whose detail rows are
                ' renamed.
                sqlList.Add("update sys_cpt_zdy_detail set countitem=? where countitem=? and pid in (select id from pub_cpt_class where typename=?)")
                sqlList.Add("update sys_cpt_item_detail set countitem=? where countitem=? and pid in (select id from pub_cpt_class where typename=?)")
                sqlList.Add("update pub_cpt_item_detail set countitem=? where countitem=? and pid in (select b.id from pub_cpt_item b, pub_cpt_class c where c.id=b.pid and c.typename=?)")
                For Each sql As String In sqlList
                    ' ExecSQLPara empties the list after every statement, so the three values are
                    ' re-added each time. Their order, newName, oldName, typeName, matches the
                    ' markers in set, where and the subquery. The result is ignored, so one
                    ' failing table does not stop the others.
                    g_db.SqlParameters.Clear()
                    g_db.SqlParameters.Add(newName)
                    g_db.SqlParameters.Add(oldName)
                    g_db.SqlParameters.Add(typeName)
                    g_db.ExecSQLPara(sql, True)
                Next
            End Sub
        End Class
    End Class
End Namespace
