''' <summary>
''' An error in one row of an import: PI logs its message and leaves the row out.
''' </summary>
Public Class ZaldavioException
    Inherits Exception

    Public Property e As J2EventArg.LogMessageEventArgs
End Class
