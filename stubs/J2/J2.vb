' Stand-in for J2, the framework of the plug-in's maker, which can't be had here: only the members
' that TelleLio uses, written from its calls. Excel files are read through the NuGet package
' ExcelDataReader.
Imports System.Runtime.CompilerServices

''' <summary>A Form with a minimum size; AutoScalingSize is only kept.</summary>
Public Class J2Form
    Inherits Form

    Public Sub New(width As Integer, height As Integer)
        MinimumSize = New Size(width, height)
    End Sub

    Public Property AutoScalingSize As Size
End Class

Namespace J2EventArg

    Public Class LogMessageEventArgs
        Inherits EventArgs

        Public Property Message As String
    End Class

    ''' <summary>Hands an object to the handler, which answers in ReturnObject or sets Cancel.</summary>
    Public Class ReturnObjectEventArgs
        Inherits CancelEventArgs

        Public Sub New(passedObject As Object)
            Me.PassedObject = passedObject
        End Sub

        Public ReadOnly Property PassedObject As Object
        Public Property ReturnObject As Object
    End Class

    Public Delegate Sub ReturnObjectEventHandler(sender As Object, e As ReturnObjectEventArgs)

End Namespace

Namespace J2Errors

    Public Class myAppException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Public Module J2ImportExport

    ''' <summary>
    ''' Reads the sheet SheetName of an .xlsx file into a DataTable, one row a sheet row from the
    ''' first, one Object column a sheet column. HDR: the first row names the columns instead.
    ''' IMEX (mixed columns as text) changes nothing here, as every cell keeps its own value.
    ''' </summary>
    Public Function ImportXLS2010(FileName As String, SheetName As String, HDR As Boolean, IMEX As Boolean) As DataTable
        Using stream = File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
              reader = ExcelDataReader.ExcelReaderFactory.CreateOpenXmlReader(stream)
            Do
                If reader.Name = SheetName Then
                    Dim rows As New List(Of Object())
                    While reader.Read()
                        Dim cells(reader.FieldCount - 1) As Object
                        For i = 0 To cells.Length - 1
                            cells(i) = reader.GetValue(i)
                        Next
                        rows.Add(cells)
                    End While
                    Return ToDataTable(SheetName, rows, HDR)
                End If
            Loop While reader.NextResult()
        End Using
        Throw New J2Errors.myAppException("Sheet '{0}' not found in '{1}'!".FormatWith(SheetName, FileName))
    End Function

    ''' <summary>
    ''' Reads the Worksheet SheetName of an XML Spreadsheet 2003 file into a DataTable, as
    ''' ImportXLS2010 does: each Cell's Data, a Number as Double, the rest as text; Row and Cell
    ''' ss:Index leave blanks before them.
    ''' </summary>
    Public Function ImportExcelXML(FileName As String, SheetName As String, HDR As Boolean) As DataTable
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim sheet = XDocument.Load(FileName).Root.Elements(ss + "Worksheet").FirstOrDefault(Function(w) CStr(w.Attribute(ss + "Name")) = SheetName)
        If sheet Is Nothing Then
            Throw New J2Errors.myAppException("Sheet '{0}' not found in '{1}'!".FormatWith(SheetName, FileName))
        End If

        Dim rows As New List(Of Object())
        For Each xRow In sheet.Elements(ss + "Table").Elements(ss + "Row")
            While rows.Count < CInt(If(xRow.Attribute(ss + "Index")?.Value, "0")) - 1
                rows.Add({})
            End While
            Dim cells As New List(Of Object)
            For Each xCell In xRow.Elements(ss + "Cell")
                While cells.Count < CInt(If(xCell.Attribute(ss + "Index")?.Value, "0")) - 1
                    cells.Add(Nothing)
                End While
                Dim data = xCell.Element(ss + "Data")
                cells.Add(If(CStr(data?.Attribute(ss + "Type")) = "Number", CObj(Xml.XmlConvert.ToDouble(data.Value)), CStr(data)))
            Next
            rows.Add(cells.ToArray())
        Next
        Return ToDataTable(SheetName, rows, HDR)
    End Function

    Private Function ToDataTable(TableName As String, Rows As List(Of Object()), HDR As Boolean) As DataTable
        Dim dt As New DataTable(TableName)
        Dim width = If(Rows.Count = 0, 0, Rows.Max(Function(r) r.Length))
        For c = 0 To width - 1
            dt.Columns.Add(If(HDR AndAlso c < Rows(0).Length AndAlso Rows(0)(c) IsNot Nothing, Rows(0)(c).ToString, "Column" & (c + 1)), GetType(Object))
        Next
        For Each r In Rows.Skip(If(HDR, 1, 0))
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

End Module

Public Module DateExtensions

    ''' <summary>The date as yyyy-MM-ddTHH:mm:ss.</summary>
    <Extension>
    Public Function SortableDateFormat(value As Date) As String
        Return value.ToString("s", Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

Public Module mod_DateTime

    Public Function myGetDateTime() As Date
        Return Date.Now
    End Function

End Module

Public Module Extensions

    <Extension>
    Public Function FormatWith(format As String, ParamArray args As Object()) As String
        Return String.Format(format, args)
    End Function

    <Extension>
    Public Function IsNullOrEmpty(value As String) As Boolean
        Return String.IsNullOrEmpty(value)
    End Function

    ''' <summary>At most the first length characters.</summary>
    <Extension>
    Public Function Left(value As String, length As Integer) As String
        Return Strings.Left(value, length)
    End Function

    <Extension>
    Public Function LastWriteTime(assembly As Reflection.Assembly) As Date
        Return File.GetLastWriteTime(assembly.Location)
    End Function

    <Extension>
    Public Function AssemblyVersion(assembly As Reflection.Assembly) As Version
        Return assembly.GetName().Version
    End Function

End Module

''' <summary>Describes the object's own properties, so that a PropertyGrid over it edits that object.</summary>
Public Class myTypeDescriptor
    Inherits CustomTypeDescriptor

    Public Sub New(instance As Object)
        MyBase.New(TypeDescriptor.GetProvider(instance).GetTypeDescriptor(instance))
    End Sub

End Class
