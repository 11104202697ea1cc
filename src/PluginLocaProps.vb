''' <summary>
''' Show Settings.
''' Settings in a Tree View.
''' </summary>
Public Class PluginLocaProps
    Private pSettings As clsPluginSettings
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="settings">clsPluginSettings - for this plugin - to be displayed in the Tree View.</param>
    Public Sub New(settings As clsPluginSettings)
        MyBase.New(300, 150)
        AutoScalingSize = New System.Drawing.Size(10, 20)

        ' Set before InitializeComponent, although the grid is only bound once the form is built.
        Me.pSettings = settings
        Me.InitializeComponent()

        ' The grid edits the settings object passed in; nothing is stored here, so saving is left
        ' to the caller.
        PropertyGrid1.SelectedObject = New myTypeDescriptor(Me.pSettings)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
