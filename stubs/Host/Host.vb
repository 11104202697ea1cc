' The example host: it does the host application's part for the TelleLio plug-in and no more, so
' that the plug-in's jobs can be started by hand. It creates the plug-in and joins its events, keeps
' the "General" settings XML in SETTINGS-FILE, answers the exchange-rate request with RATE and
' shows the plug-in's settings window.
'   Host SETTINGS-FILE                              clicks the plug-in's "Settings" menu item
'   Host SETTINGS-FILE STOCK-FILE SUPPLIER [RATE]   imports the stock file and prints the results
Module Host

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length <> 1 AndAlso args.Length < 3 Then
            Console.WriteLine("usage: Host SETTINGS-FILE [STOCK-FILE SUPPLIER-CODE [RATE]]")
            Return 2
        End If
        Dim settingsFile = args(0)
        Dim rate = If(args.Length > 3, args(3), Nothing)

        Dim plugin As New TelleLio.PI()
        AddHandler plugin.SettingsAction,
            Sub(sender, e)
                If e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetValue Then
                    e.SettingValue = If(File.Exists(settingsFile), File.ReadAllText(settingsFile), Nothing)
                Else
                    File.WriteAllText(settingsFile, e.SettingValue)
                End If
            End Sub
        AddHandler plugin.GetExchangeRate,
            Sub(sender, e)
                If rate Is Nothing Then
                    e.Cancel = True
                Else
                    e.ReturnObject = Decimal.Parse(rate, Globalization.CultureInfo.InvariantCulture)
                End If
            End Sub
        AddHandler plugin.LogMessage, Sub(sender, e) Console.WriteLine("log: " & e.Message)
        AddHandler plugin.PropertyGridSettings,
            Sub(settings, e)
                Using form As New TelleLio.PluginLocaProps(CType(settings, TelleLio.clsPluginSettings))
                    form.ShowDialog()
                End Using
                e.Cancel = False
            End Sub

        Console.WriteLine("{0} {1}, {2}", plugin.Name, plugin.AboutVersion, plugin.AboutDate)
        Console.WriteLine("File dialog filter: {0}", plugin.FileDialogFilter)
        Console.WriteLine("Logo: {0}x{1}", plugin.Logo.Width, plugin.Logo.Height)

        Try
            If args.Length = 1 Then
                plugin.ContextMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(item) item.Text = "Settings").PerformClick()
            Else
                Using reader As New StreamReader(New FileStream(args(1), FileMode.Open, FileAccess.Read))
                    For Each result In plugin.PreProcessData(reader, Nothing, args(2))
                        Console.WriteLine(result.Value)
                    Next
                End Using
            End If
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function

End Module
