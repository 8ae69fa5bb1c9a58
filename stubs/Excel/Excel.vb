' Stand-in for Excel (EXCEL.EXE), which this machine lacks: it only stays running until its
' standard input ends, so that setup's isExcelRunning finds it among the processes' modules.
Module Excel
    Sub Main()
        Console.In.ReadToEnd()
    End Sub
End Module
