' Reads readings from standard input, one a line as
' "year month day hour minute temperature humidity", and writes them as XML.
Module Program
    Sub Main()
        Dim ds As New DataLogSet()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing
            Dim v As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ds.DataTable1.AddDataTable1Row(CInt(v(0)), CInt(v(1)), CInt(v(2)), CInt(v(3)), CInt(v(4)), CSng(v(5)), CSng(v(6)))
            line = Console.ReadLine()
        Loop
        ds.WriteXml(Console.Out, XmlWriteMode.WriteSchema)
    End Sub
End Module
