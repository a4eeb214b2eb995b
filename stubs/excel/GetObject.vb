' Stand-in for the Visual Basic runtime's GetObject, compiled in only when the program is not
' built on Windows. Mono's runtime refuses GetObject whenever PathName is Nothing, and there is no
' COM here to find a running Excel, so the unchanged calls in ExcelFunctions bind to this one
' (it sits in the program's own namespace) and it hands on to CreateObject for the class asked for.
Module ExcelGetObject

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        GetObject = CreateObject([Class])
    End Function

End Module
