''' <summary>
''' Clicks the plug-in's one Settings menu item through TestHost, whose OnEdit stands where the host
''' shows its settings window and edits the clsPluginSettings it is handed. An edit that sets Cancel
''' to False is stored through one SetValue request and reaches the next import. An edit that does
''' not set Cancel to False stores nothing.
''' </summary>
Public Class SettingsTests

    Private Shared Sub ClickSettings(host As TestHost)
        host.Plugin.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Single(Function(item) item.Text = "Settings").PerformClick()
    End Sub

    <Fact>
    Public Sub AnEditThatTheHostAcceptsIsSavedAndUsedByTheNextImport()
        Dim host As New TestHost With {.OnEdit = Sub(settings, e)
                                                     settings.LocationCode = "WH2"
                                                     e.Cancel = False
                                                 End Sub}
        ClickSettings(host)

        Assert.Equal(1, host.SetValueCount)
        Dim result = host.Import(TestHost.DataFile("stock.xml"))
        Assert.All(result("Transaction2").Descendants("Location"), Sub(l) Assert.Equal("WH2", l.Value))
        Assert.Equal({1.875, 0.06}, result("Transaction2").Descendants("Price").Select(Function(p) CDbl(p)))
    End Sub

    <Fact>
    Public Sub AnEditLeftCancelledIsNotSaved()
        Dim host As New TestHost With {.OnEdit = Sub(settings, e) settings.LocationCode = "WH2"}
        Dim before = host.SettingsXml
        ClickSettings(host)

        Assert.Equal(0, host.SetValueCount)
        ' Same, not Equal: SettingsXml must still be the very string it was, not a rewrite with
        ' the same text.
        Assert.Same(before, host.SettingsXml)
    End Sub

    <Fact>
    Public Sub DescribesItselfWithItsLogoAndOneSettingsItem()
        Dim plugin As New TelleLio.PI()
        Assert.Equal(New Size(32, 32), plugin.Logo.Size)
        Assert.Same(plugin.ContextMenuStrip, plugin.ContextMenuStrip)
        Assert.Equal({"Settings"}, plugin.ContextMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text))
    End Sub

End Class
