''' <summary>
''' Joins a PI to its events as the host application does: keeps its "General" settings XML
''' (starting from data\settings.xml), answers the exchange rate with Rate (Nothing cancels) and
''' hands the settings to OnEdit where the host would show its settings window.
''' </summary>
Friend Class TestHost
    Public ReadOnly Plugin As New TelleLio.PI()
    Public SettingsXml As String = File.ReadAllText(DataFile("settings.xml"))
    Public Rate As Object = 2D
    Public SetValueCount As Integer
    Public OnEdit As Action(Of TelleLio.clsPluginSettings, CancelEventArgs)

    Public Sub New()
        AddHandler Plugin.SettingsAction,
            Sub(sender, e)
                If e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetValue Then
                    e.SettingValue = SettingsXml
                Else
                    SettingsXml = e.SettingValue
                    SetValueCount += 1
                End If
            End Sub
        AddHandler Plugin.GetExchangeRate,
            Sub(sender, e)
                e.ReturnObject = Rate
                e.Cancel = Rate Is Nothing
            End Sub
        AddHandler Plugin.PropertyGridSettings, Sub(settings, e) OnEdit(CType(settings, TelleLio.clsPluginSettings), e)
    End Sub

    Public Shared Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    ''' <summary>Opens the file as the host does and hands it to the plug-in for supplier SUP01.</summary>
    Public Function Import(fileName As String) As Dictionary(Of String, XElement)
        Using reader As New StreamReader(New FileStream(fileName, FileMode.Open, FileAccess.Read))
            Return Plugin.PreProcessData(reader, Nothing, "SUP01")
        End Using
    End Function
End Class
