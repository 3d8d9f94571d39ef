''' <summary>
''' Keeps program-wide settings as public module fields: startup path, system name, database choice
''' and a password.
''' </summary>
Module PubModule
    Public SysPath As String = ""    '系统启动路径
    Public SysName As String = ""    '系统名称.
    Public DbIsDefault As Integer = 1  '是否连接默认数据库
    Public DbPath As String = Nothing
    Public DbName As String = Nothing
    Public SysPassWord As String = "SYS_PASSWORD_PLACEHOLDER"
End Module
