' Stand-in for AngelSQL's DB.exe (C:\AngelSQLNet\AngelSQL\DB.exe), the outside database program that 038_part runs
' and waits for, to refresh a branch's sales of a day (SCRIPT FILE C:\AzureToGlobo\AzureToGlobo.csx MESSAGE {json}).
' It only notes what it was asked, in DB.log beside itself, and ends.
Module DB
    Sub Main(args As String())
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location), "DB.log"), String.Join(" ", args) & vbLf)
    End Sub
End Module
