' Stand-in for the host application's plug-in contracts (namespace IBSPI), which can't be had here:
' only the members that TelleLio's PI implements.
Namespace Global.IBSPI

    Public Enum enumFileLocation
        Client
    End Enum

    Public Enum enumPreProcessorType
        Stock
    End Enum

    Public Interface IIBSPI
        ReadOnly Property FileDialogFilter As String
        ReadOnly Property FileLocation As enumFileLocation
        ReadOnly Property PreProcessorType As enumPreProcessorType
    End Interface

    Public Interface IInterCompanyDataExchangePreProcessor
        Event GetExchangeRate As J2.J2EventArg.ReturnObjectEventHandler
        Function PreProcessData(oDataStream As StreamReader, oDataStream2 As StreamReader, SupplierCode As String) As Dictionary(Of String, XElement)
        Sub ExportTransaction(xmlExportData As XElement, Reference As String)
    End Interface

End Namespace
