''' <summary>
''' Prints one parameter of a GDX file as a table, with the descriptions of a GREF definition,
''' and its dimensions XML. Arguments: GDX file, GREF file, parameter name.
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        Dim data As New DordeRix.GDXDataSet(args(0), args(1))
        If data.ErrorString <> "" Then
            Console.Error.WriteLine(data.ErrorString)
            Return 1
        End If
        data.GetDatableForParameter(args(2))
        For Each column As DataColumn In data.GridDataTable.Columns
            Console.Write(column.ColumnName.PadRight(14))
        Next
        Console.WriteLine()
        For Each row As DataRow In data.GridDataTable.Rows
            For Each item As Object In row.ItemArray
                Console.Write(item.ToString().PadRight(14))
            Next
            Console.WriteLine()
        Next
        Console.WriteLine()
        Console.Write(data.GetDimensionsXMLFileFor(args(2)))
        Return 0
    End Function
End Module
