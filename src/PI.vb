' Turns a supplier's stock spreadsheet (.xml or .xlsx) into three XML fragments for inter-company
' data exchange: StockBC rows, Stocks rows and a Transaction2 purchase transaction. PreProcessData
' accepts only a file-backed stream with a supported extension and hands the file path to
' PreProcessStockData. That method loads settings through the SettingsAction event and asks the
' host for an exchange rate through GetExchangeRate. It then reads the sheet into a DataTable and
' builds the elements row by row. EditSettings reads and writes the same "General" setting, so the
' host must handle SettingsAction before either an import or a settings edit is attempted.
Imports J2
Imports J2.J2EventArg
Imports IBSPI
Imports J2.J2Errors
Imports System.IO
Imports System.ComponentModel

Public Class PI
    Implements IBSPI.IInterCompanyDataExchangePreProcessor, J2BasePI.iJ2BasePI, IBSPI.IIBSPI, J2BasePI.iJ2BaseSettingsPI, J2BasePI.iLogMessages


#Region " Events "

#Region " iLogMessage Interface "
    Public Event LogMessage(sender As Object, e As J2EventArg.LogMessageEventArgs) Implements J2BasePI.iLogMessages.LogMessage
#End Region 'iLogMessage
#End Region 'Events

#Region " Interface "
#Region "Inter-Company Data Exchange Pre-Processor Interface "

    Public Event GetExchangeRate As ReturnObjectEventHandler Implements IInterCompanyDataExchangePreProcessor.GetExchangeRate

    Public ReadOnly Property FileDialogFilter As String Implements IIBSPI.FileDialogFilter
        Get
            ' Display/pattern pairs for the host's open-file dialog; the two extensions are the
            ' only ones PreProcessData accepts.
            Return "XML Spreadsheet (*.xml)|*.xml|Excel File (*.xlsx)|*.xlsx"
        End Get
    End Property

    Public ReadOnly Property FileLocation As enumFileLocation Implements IIBSPI.FileLocation
        Get
            Return enumFileLocation.Client
        End Get
    End Property

    Public ReadOnly Property PreProcessorType As enumPreProcessorType = enumPreProcessorType.Stock Implements IIBSPI.PreProcessorType


    ''' <summary>
    ''' Sub routine to Pre-process an .xlsx (EXCEL) file for Zaldavio Stock
    ''' </summary>
    ''' <param name="oDataStream">StreamReader containing the raw Data from the data file (EXCEL file).</param>
    ''' <param name="SupplierCode">String for Supplier Code (i.e. CDS01)</param>
    ''' <remarks></remarks>
    Public Function PreProcessData(oDataStream As StreamReader, oDataStream2 As StreamReader, SupplierCode As String) As Dictionary(Of String, XElement) Implements IInterCompanyDataExchangePreProcessor.PreProcessData

        ' A missing reader is rejected before its stream is inspected.
        If oDataStream Is Nothing Then
            Throw New Exception("DataStream is empty!")
        End If

        If oDataStream IsNot Nothing Then
            ' The spreadsheet is reopened by path rather than read from the stream, so only a
            ' FileStream is accepted. Short type names are compared, so a subclass of FileStream
            ' with another name is rejected.
            If oDataStream.BaseStream.GetType.Name.ToUpperInvariant = GetType(FileStream).Name.ToUpperInvariant Then
                Dim oFileInfo As New FileInfo(CType(oDataStream.BaseStream, System.IO.FileStream).Name)

                ' The extension test ignores case, so "DATA.XLSX" passes.
                If oFileInfo.Extension.Equals(".xml", StringComparison.InvariantCultureIgnoreCase) OrElse oFileInfo.Extension.Equals(".xlsx", StringComparison.InvariantCultureIgnoreCase) Then
                    Return PreProcessStockData(oFileInfo.FullName, SupplierCode)
                Else
                    Throw New NotImplementedException("Files of extension type '{0}' are not implemented!".FormatWith(oFileInfo.Extension))
                End If
            Else
                Throw New NotImplementedException("Data Streams of type '{0}' are not implemented!".FormatWith(oDataStream.BaseStream.GetType.FullName))
            End If
        Else
            Throw New myAppException("No import file!")
        End If

    End Function

    ''' <summary>
    ''' Returns a dictionary keyed "StockBC", "Stocks" and "Transaction2". Any settings, rate or
    ''' file problem throws before any row is read.
    ''' </summary>
    Private Function PreProcessStockData(ExcelFileName As String, SupplierCode As String) As Dictionary(Of String, XElement)
        Dim Settings As clsPluginSettings = Nothing

        ' Settings live with the host as serialized XML under the name "General". The handler
        ' fills SettingValue on the same args object.
        Dim args As New J2BasePI.PluginSettingsEventArgs With {.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetValue, .Plugin = Me, .SettingName = "General"}
        RaiseSettingAction(args)

        If args.SettingValue IsNot Nothing Then
            Settings = clsPluginSettings.DeserializeFromXML(args.SettingValue)
        Else
            Throw New Exception("Could not get Settigns for this Plugin!")
        End If

        ' The request carries the source currency. The handler either sets Cancel or puts the rate
        ' in ReturnObject.
        Dim Eargs As New J2EventArg.ReturnObjectEventArgs(Settings.SourceCurrency)
        RaiseEvent GetExchangeRate(Me, Eargs)

        If Eargs.Cancel = True Then
            Throw New Exception("Did not get Exchange Rate for '{0}'".FormatWith(Settings.SourceCurrency))
        Else
            ' DirectCast needs a boxed Decimal exactly; a rate returned as Double throws
            ' InvalidCastException here.
            Dim frmExchRate As Decimal = DirectCast(Eargs.ReturnObject, Decimal)

            If Settings.LocationCode.IsNullOrEmpty() Then
                Throw New Exception("Location Code is not set in the Settings for this Plugin!")
            Else
                Dim dt As DataTable

                ' The extension is checked again, this time without the dot, to choose the reader;
                ' both readers take the sheet name from settings.
                If ExcelFileName.EndsWith("xlsx", StringComparison.InvariantCultureIgnoreCase) Then
                    dt = J2.J2ImportExport.ImportXLS2010(ExcelFileName, Settings.ExcelSheetNameToImport, False, False)
                ElseIf ExcelFileName.EndsWith("xml", StringComparison.InvariantCultureIgnoreCase) Then
                    dt = J2.J2ImportExport.ImportExcelXML(ExcelFileName, Settings.ExcelSheetNameToImport, False)
                Else
                    Throw New NotImplementedException("Can only import files of type XML and XLSX!")
                End If

                'Build the XElements.

                Dim xStart As New XElement("Transaction2",
                    ""  'needed so that is is not self closing
                        )
                xStart.Add(New XElement("Ledger", "P"))

                Dim xTransactionHeader As New XElement("TransactionHeader",
                    ""  'needed so that is is not self closing
                                            )

                With xTransactionHeader
                    'Create Header.
                    .Add(New XElement("THTranCode", "PI"))
                    .Add(New XElement("THDate", J2.DateExtensions.SortableDateFormat(J2.mod_DateTime.myGetDateTime())))
                    .Add(New XElement("THExtRef", ""))
                    .Add(New XElement("THCSCode", SupplierCode))
                End With

                'sumTotalCost
                Dim sumTotalCost As Decimal = 0

                Dim xTrans As New XElement("TransactionLines")

                'Create Stock BC
                Dim xStockBC As New XElement("StockBC", "")                 'needed so that is is not self closing
                Dim xStocks As New XElement("Stocks", "")               'needed so that is is not self closing

                ' Counts every DataTable row, including the leading ones that are skipped, so
                ' RowNo matches the sheet position.
                Dim RowNo As Integer = 0

                For Each dr As DataRow In dt.Rows
                    Try
                        RowNo = RowNo + 1

                        ' The first 2 rows of an .xml file and the first 3 of an .xlsx file are
                        ' skipped. For example, in an .xlsx file the fourth row is the first one
                        ' imported.
                        If RowNo > If(ExcelFileName.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase), 2, 3) Then 'Starting Row;

                            ' Column 10 supplies the StockBC code and column 1 the stock code. The
                            ' ImportType attribute values are passed through unchanged for later
                            ' processing.
                            xStockBC.Add(New XElement("Row", New XAttribute("ImportType", "Skip"),
                                                        New XElement("SBCCode", dr(10).ToString.Trim),
                                                        New XElement("SBCStkCode", dr(1).ToString.Trim),
                                                        New XElement("SBCType", "S")
                                                        )
                                        )

                            ' The description is cut to 40 characters before trimming, so a value
                            ' with leading spaces can end up shorter than 40.
                            xStocks.Add(New XElement("Row", New XAttribute("ImportType", "MustBeMatched"),
                                                        New XElement("StkCode", dr(1).ToString.Trim),
                                                        New XElement("StkDesc", dr(2).ToString.Left(40).Trim)
                                                        )
                                        )

                            'Adjust cost from file by dividing by Exchange rate and Cost Adjustment Ratio.
                            Dim UnitCost As Double = CDec(dr(5).ToString) / CDec(dr(3).ToString.Trim) * Settings.CostAdjustmentRatio / frmExchRate
                            ' Quantity is column 3 times column 4; for example, 12 * 3 = 36.
                            Dim Qty As Decimal = CDec(dr(3).ToString.Trim) * CDec(dr(4).ToString.Trim)

                            ' RowNo restarts at 1 for the first imported row and is padded to at
                            ' least four digits. For example, the fourth .xlsx row becomes "0001",
                            ' and row 10003 becomes "10000".
                            Dim xItem As New XElement("Item", New XAttribute("OrigICDERefCode", dr(1).ToString.Trim),
                                                        New XElement("RowNo", (RowNo - If(ExcelFileName.EndsWith(".xml", StringComparison.InvariantCultureIgnoreCase), 2, 3)).ToString("D4")),
                                                        New XElement("Code", "<Update>"),
                                                        New XElement("Location", Settings.LocationCode),
                                                        New XElement("Qty", Qty),
                                                        New XElement("Price", UnitCost)
                                                        )

                            sumTotalCost += UnitCost * Qty
                            xTrans.Add(xItem)
                        End If

                    Catch ex As ZaldavioException
                        ' Only ZaldavioException is logged and its row dropped; any other error,
                        ' such as a non-numeric cell or division by zero, ends the whole import.
                        RaiseEvent LogMessage(Me, ex.e)
                    End Try
                Next

                ' Capacity 3 matches the three fixed keys.
                Dim Result As New Dictionary(Of String, XElement)(3)
                Result.Add("StockBC", xStockBC)
                Result.Add("Stocks", xStocks)

                ' The order of these Add calls fixes the child order as Ledger, TransactionHeader,
                ' then TransactionLines.
                xStart.Add(xTransactionHeader)
                xStart.Add(xTrans)
                Result.Add("Transaction2", xStart)
                Return Result
            End If

        End If

    End Function

    Public Sub ExportTransaction(xmlExportData As XElement, Reference As String) Implements IInterCompanyDataExchangePreProcessor.ExportTransaction

        Throw New NotImplementedException("'ExportTransaction()' is not yet implemented in this plugin!")

    End Sub
#End Region
#End Region 'Interface

#Region "iJ2BasePI Interface"
    Private Sub PluginInitialized() Implements J2BasePI.iJ2BasePI.PluginInitialized
    End Sub


    Public ReadOnly Property SortOrder As Byte Implements J2BasePI.iJ2BasePI.SortOrder
        Get
            Return 50
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean Implements J2BasePI.iJ2BasePI.Enabled
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property AboutAuthor As String Implements J2BasePI.iJ2BasePI.AboutAuthor
        Get
            Return "Example Software"
        End Get
    End Property

    Public ReadOnly Property AboutCopyright As String Implements J2BasePI.iJ2BasePI.AboutCopyright
        Get
            Return "© Example Software"
        End Get
    End Property

    Public ReadOnly Property AboutDescription As String Implements J2BasePI.iJ2BasePI.AboutDescription
        Get
            Return "Zaldavio Inter-Company Data Exchange Pre-Processor"
        End Get
    End Property

    Public ReadOnly Property AboutFullName As String Implements J2BasePI.iJ2BasePI.AboutFullName
        Get
            Return "Zaldavio Inter-Company Data Exchange Pre-Processor"
        End Get
    End Property

    Public ReadOnly Property AboutDate As Date Implements J2BasePI.iJ2BasePI.AboutDate
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.LastWriteTime
        End Get
    End Property

    Public ReadOnly Property AboutVersion As Version Implements J2BasePI.iJ2BasePI.AboutVersion
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly.AssemblyVersion
        End Get
    End Property

    Public ReadOnly Property DLLFile As String Implements J2BasePI.iJ2BasePI.DLLFile
        Get
            ' Full path of the loaded plugin assembly.
            Return New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FullName
        End Get
    End Property

    Private _ContextMenuStrip As ContextMenuStrip = Nothing
    ''' <summary>
    ''' The menu is built on first access and cached, so its single Settings item is added only
    ''' once. Choosing that item runs EditSettings.
    ''' </summary>
    Public ReadOnly Property ContextMenuStrip As ContextMenuStrip Implements J2BasePI.iJ2BasePI.ContextMenuStrip
        Get
            If _ContextMenuStrip Is Nothing Then
                _ContextMenuStrip = New ContextMenuStrip
                _ContextMenuStrip.Items.Add("Settings", Nothing, Sub() Me.EditSettings())
            End If
            Return _ContextMenuStrip
        End Get
    End Property

    Public ReadOnly Property ToolTipText As String Implements J2BasePI.iJ2BasePI.ToolTipText
        Get
            Return "Zaldavio Inter-Company Data Exchange Pre-Processor"
        End Get
    End Property

    Public ReadOnly Property UID As Guid Implements J2BasePI.iJ2BasePI.UID
        Get
            ' A constant Guid keeps the plugin's identity the same every time it is loaded.
            Return New Guid("552483dd-aab6-4c06-943d-334f65752904")
        End Get
    End Property

    Public ReadOnly Property Logo As Image Implements J2BasePI.iJ2BasePI.Logo
        Get
            Return My.Resources.zaldavio
        End Get
    End Property

    Public ReadOnly Property Name As String Implements J2BasePI.iJ2BasePI.Name
        Get
            Return "Zaldavio Inter-Company Data Exchange Pre-Processor"
        End Get
    End Property

#Region "Plugin Settings"

    Public Event PropertyGridSettings(sender As Object, e As CancelEventArgs) Implements J2BasePI.iJ2BaseSettingsPI.PropertyGridSettings

    Public Event SettingsAction(sender As J2BasePI.iJ2BasePI, e As J2BasePI.PluginSettingsEventArgs) Implements J2BasePI.iJ2BaseSettingsPI.SettingsAction

    ''' <summary>
    ''' Defaults to None until the host sets it.
    ''' </summary>
    Public Property enuSettingsType As J2BasePI.App_Library.enumPluginSettingsType = J2BasePI.App_Library.enumPluginSettingsType.None Implements J2BasePI.iJ2BaseSettingsPI.enuSettingsType

    Public Property GetSuffixName As String = "" Implements J2BasePI.iJ2BaseSettingsPI.GetSuffixName

    ''' <summary>
    ''' The host must subscribe to SettingsAction. SettingsActionEvent is the delegate field that
    ''' Visual Basic generates for the event, and it is Nothing when no handler is attached, so this
    ''' throws instead of returning an empty value.
    ''' </summary>
    Friend Sub RaiseSettingAction(ByRef e As J2BasePI.PluginSettingsEventArgs)

        If SettingsActionEvent IsNot Nothing Then
            RaiseEvent SettingsAction(Me, e)
        Else
            Throw New Exception("Event 'SettingsAction' is not handled!")
        End If
    End Sub

    ''' <summary>
    ''' Reads the stored settings, lets the host show them in a property grid and writes them back
    ''' only if the edit is confirmed. When no settings are stored it does nothing, unlike the
    ''' import, which throws.
    ''' </summary>
    Public Sub EditSettings()
        Dim pSettings As clsPluginSettings = Nothing

        Dim e As New J2BasePI.PluginSettingsEventArgs With {.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.GetValue, .Plugin = Me, .SettingName = "General"}
        RaiseSettingAction(e)

        If e.SettingValue IsNot Nothing Then
            pSettings = clsPluginSettings.DeserializeFromXML(e.SettingValue)

            ' Cancel starts as True, so if no handler runs or the dialog is dismissed, the stored
            ' settings stay unchanged.
            Dim er As New System.ComponentModel.CancelEventArgs With {.Cancel = True}
            ' The settings object is passed as the sender so the handler can edit it in place.
            RaiseEvent PropertyGridSettings(pSettings, er)
            If er.Cancel = False Then
                ' The same args object is reused with the action switched to SetValue, so the
                ' setting name and plugin stay as they were when read.
                e.SettingValue = pSettings.SerializeToXML()
                e.SettingAction = J2BasePI.PluginSettingsEventArgs.enumSettingAction.SetValue
                RaiseSettingAction(e)
            End If
        End If

    End Sub


#End Region
#End Region 'iJ2BasePI Interface


End Class
