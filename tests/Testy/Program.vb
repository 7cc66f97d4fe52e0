''' <summary>
''' The tests' entry. Started with one number, it is the program in single-WZ mode (its command line
''' is just that TrnID): behind the licence check it ticks the first item row and presses
''' "Rozpocznij generowanie". Form1 ends the process with 0 after a clean run; when it stays open
''' this returns 2.
''' </summary>
Module Program
    ''' <summary>The licence state as the program starts, before any test changes it.</summary>
    Public Wersja_Demo_Na_Starcie As Boolean

    Function Main(args As String()) As Integer
        Wersja_Demo_Na_Starcie = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo
        If args.Length = 1 AndAlso IsNumeric(args(0)) Then
            JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = False
            Dim f = Uruchom()
            Console.WriteLine(f.Label1.Text & " | " & f.DGV.Rows.Count & " | " & f.SplitContainer1.Panel1Collapsed)
            Zaznacz(f, 0)
            f.Button_Zapisz.PerformClick()
            Console.WriteLine("Bledow: " & f.Form_Status_Bledow)
            Return 2
        End If
        Return Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
    End Function
End Module
