' Runs a SQL query named in a chat command against a SQL Server database and returns the result
' table as plain text. The command "xslct" is reported through GetPublishInfo (one command, no
' tags) and GetPublishCommandInfo for index 1, and is then carried out by ParseCommand. Configure
' only shows the About form modally, and the remaining hooks return fixed values or nothing.
Imports System.Data.SqlClient

Public Class MessengerSQLPlugin

    Public Function Initialize(ByVal nVersion As Long, ByVal sUserEmail As String, ByVal oMessenger As Object) As Boolean
        Return True
    End Function

    Public Function Uninitialize() As Object

    End Function

    Public Function Configure()
        Using newConfig As New About
            newConfig.ShowDialog()
        End Using
    End Function

    Public Function GetPublishInfo(ByRef sPluginName As String, ByRef nCommandCount As Long, ByRef nTagCount As Long) As Boolean
        sPluginName = "PlusSQLPlugin"
        nCommandCount = 1
        nTagCount = 0

        Return True
    End Function

    ''' <summary>
    ''' Only index 1 fills the ByRef outputs; any other index leaves them unchanged.
    ''' </summary>
    Public Function GetPublishCommandInfo(ByVal nCommandIdx As Long, ByRef sName As String, ByRef sValue As String, ByRef sHelp As String)
        Select Case nCommandIdx
            Case 1
                sName = "Select"
                sValue = "xslct"
                sHelp = "Select a database using SQL and return the result"
        End Select
    End Function

    Public Function GetPublishTagInfo(ByVal nTagIdx As Long, ByRef sName As String, ByRef sValue As String)

    End Function

    ''' <summary>
    ''' Returns True for "/xslct" in any letter case, even when the query fails, because errors go
    ''' into sResult as text; other commands return False and leave sResult untouched.
    ''' </summary>
    Public Function ParseCommand(ByVal sCommand As String, ByVal sCommandArg As String, ByVal oConversationWnd As Object, ByRef sResult As String) As Boolean
        Dim Connection As Data.SqlClient.SqlConnection = Nothing
        If sCommand.ToLower = "/xslct" Then
            Try
                ' Arguments are space-separated: host, user, password, database, then the query
                ' words. For example, "db1 sa pw Sales SELECT * FROM T" gives the query "SELECT *
                ' FROM T " with a trailing space. Fewer than four words raise an index error,
                ' which is caught below.
                Dim AllArgs() As String = sCommandArg.Split(" "c)
                Dim hostname As String = AllArgs(0)
                Dim user As String = AllArgs(1)
                Dim pass As String = AllArgs(2)
                Dim DBName As String = AllArgs(3)
                Dim SQLStatement As String = ""
                sResult = ""
                For i As Integer = 4 To AllArgs.GetUpperBound(0)
                    SQLStatement &= AllArgs(i) & " "
                Next

                ' Uses SQL Server authentication with the user ID and password from the arguments
                ' instead of the Windows login.
                Dim connString As String = _
                        "Integrated Security=false; Server=" & hostname & _
                        "; User ID=" & user & "; Password=" & pass & _
                        "; Database=" & DBName
                Connection = New Data.SqlClient.SqlConnection(connString)
                Dim Command As New System.Data.SqlClient.SqlCommand(SQLStatement, Connection)
                Dim MyData As New DataTable()
                Dim da As New SqlDataAdapter(Command)

                Connection.Open()
                da.Fill(MyData)
                ' Output is a line of column captions, then one line per row, with values joined
                ' by spaces; Convert.ToString turns DBNull into an empty string.
                For Each c As DataColumn In MyData.Columns
                    sResult &= c.Caption & " "
                Next
                sResult &= System.Environment.NewLine
                For Each r As DataRow In MyData.Rows
                    For Each o As Object In r.ItemArray
                        sResult &= Convert.ToString(o) & " "
                    Next
                    sResult &= System.Environment.NewLine
                Next
            Catch ex As Exception
                ' Replaces any partial output with the full exception text.
                sResult = ex.ToString
            Finally
                ' Connection is still Nothing if the error happened before it was created.
                If Not Connection Is Nothing Then
                    Connection.Close()
                End If
            End Try
            Return True
        End If
        Return False
    End Function

    Public Function ParseTag(ByVal sTag As String, ByVal oConversationWnd As Object, ByRef sResult As String) As Boolean
        Return False
    End Function

    Public Function ReceiveNotify(ByVal sNotifyCode As String, ByVal sText As String, ByVal sContactName As String, ByVal oConversationWnd As Object, ByRef sTextToSend As String) As Boolean
        Return False
    End Function

End Class
