Imports IBS_DAL
Imports J2
Imports J2.J2_Lib
Imports J2BasePI
Imports Transaction_Item_Loc_Qtys_PI

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Does the host's part for the tests: answers SettingsAction from the stored XML.</summary>
Friend Class Host
    ''' <summary>
    ''' This holds the XML that is handed back for "General". An empty string gives the default
    ''' settings, and Nothing makes the plug-in throw when it reads a setting.
    ''' </summary>
    Public Stored As String
    ''' <summary>
    ''' Counts the writes, so that a test can tell whether EditSettings saved anything.
    ''' </summary>
    Public Puts As Integer
    Public ReadOnly Plugin As New ucItemInfo
    ''' <summary>
    ''' The unique name gives each form its own registry key under Software\J2\Forms. This keeps
    ''' values left by earlier tests out, unless a test sets the name itself.
    ''' </summary>
    Public ReadOnly Form As New myBaseForm With {.Name = "Test " & Guid.NewGuid.ToString("N")}

    ''' <summary>
    ''' The handler is attached here, before any test reads a setting, and settings other than
    ''' "General" are left unanswered. oApp and DataFile are shared by the whole process, which is
    ''' why the assembly turns off test parallelization.
    ''' </summary>
    Public Sub New(Optional Settings As clsPluginSettings = Nothing)
        Stored = If(Settings Is Nothing, "", Settings.SerializeToXML)
        oApp = New clsApp With {.AppName = "Tests"}
        ApplicationLibrary.DataFile = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-data.xml")
        AddHandler Plugin.SettingsAction, Sub(sender As iJ2BasePI, e As PluginSettingsEventArgs)
                                              If e.SettingName <> "General" Then Exit Sub
                                              If e.SettingAction = PluginSettingsEventArgs.enumSettingAction.PutSetting Then
                                                  Stored = e.SettingValue
                                                  Puts += 1
                                              Else
                                                  e.SettingValue = Stored
                                              End If
                                          End Sub
    End Sub

    ''' <summary>Shows the panel on the form, as the host does when the panel is to be shown.</summary>
    Public Function Show() As myBaseForm
        Form.Controls.Add(Plugin)
        Form.Show()
        ' Pumping messages once lets the form finish loading and laying out the panel before the
        ' test looks at it.
        Application.DoEvents()
        Return Form
    End Function

    Public Function Find(Name As String) As Control
        ' The search includes nested controls. Indexing with (0) throws when no control has that
        ' name.
        Return Plugin.Controls.Find(Name, True)(0)
    End Function

    Public ReadOnly Property List As ListBox
        Get
            Return Find("lbLocQtys")
        End Get
    End Property

    ''' <summary>Pumps the form's messages until the condition holds or two seconds have passed.</summary>
    Public Shared Sub WaitFor(Condition As Func(Of Boolean), Optional Seconds As Double = 2)
        Dim Until = Now.AddSeconds(Seconds)
        ' The condition is checked before each sleep, so the loop returns at once if the condition
        ' already holds. It ends by wall-clock time and does not fail by itself; the assertion
        ' that follows decides.
        Do Until Condition() OrElse Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Shared Function Line(oItem As IItem) As Item
        Return New Item With {.ItemObject = oItem}
    End Function
End Class
