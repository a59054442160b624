''' <summary>
''' Checks the parts of the plug-in the chat sees, with no database involved: the name and single
''' command it publishes, that commands, tags and notices it does not own come back unhandled with
''' the result untouched, and that Configure shows the About form. xUnit builds a fresh instance for
''' each test, so Plugin starts uninitialized every time, and only PublishesOneCommand calls
''' Initialize.
''' </summary>
Public Class PluginTests
    Private ReadOnly Plugin As New MessengerSQLPlugin.MessengerSQLPlugin

    <Fact>
    Public Sub PublishesOneCommand()
        Assert.True(Plugin.Initialize(1, "user@example.com", Nothing))
        Dim name As String = "", commands As Long, tags As Long
        Assert.True(Plugin.GetPublishInfo(name, commands, tags))
        Assert.Equal({"PlusSQLPlugin", "1", "0"}, {name, CStr(commands), CStr(tags)})
        Dim title As String = "", value As String = "", help As String = ""
        Plugin.GetPublishCommandInfo(1, title, value, help)
        Assert.Equal({"Select", "xslct", "Select a database using SQL and return the result"}, {title, value, help})
    End Sub

    <Fact>
    Public Sub PassesOverOtherCommandsTagsAndNotices()
        Dim result As String = "as typed"
        Assert.False(Plugin.ParseCommand("/other", "a b c d SELECT 1", Nothing, result))
        Assert.Equal("as typed", result)
        Assert.False(Plugin.ParseTag("(tag)", Nothing, result))
        Assert.False(Plugin.ReceiveNotify("code", "text", "contact", Nothing, result))
    End Sub

    <Fact>
    Public Sub ConfigureShowsAboutUntilClosed()
        Dim seen As Boolean = False
        Dim closer As New Timer With {.Interval = 200}
        ' Configure blocks until the form closes, so this Windows Forms timer, whose ticks run on
        ' the loop the modal form pumps, is what finds the About form and clicks its cancel
        ' button.
        AddHandler closer.Tick, Sub()
                                    Dim about As Form = Application.OpenForms.OfType(Of MessengerSQLPlugin.About)().FirstOrDefault()
                                    If about IsNot Nothing Then
                                        seen = True
                                        about.CancelButton.PerformClick()
                                    End If
                                End Sub
        closer.Start()
        Plugin.Configure()
        closer.Stop()
        Assert.True(seen)
    End Sub
End Class
