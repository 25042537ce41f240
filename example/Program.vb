''' <summary>
''' Saves two rows into the calendar with DodajRedove on one connector, then opens a second
''' connector and prints each row its Planer reads back.
''' </summary>
Module Program
    Sub Main()
        Dim c As New Outlook.OutlookConnector
        Console.WriteLine("Alive: " & c.Alive)
        ' Clone copies Planer's columns but no rows, so only the two added rows reach DodajRedove.
        Dim t = c.Planer.Clone
        t.Rows.Add(Nothing, #12/21/2026 9:00:00 AM#, #12/21/2026 10:00:00 AM#, "Sastanak", 2)
        t.Rows.Add(Nothing, #12/22/2026 12:00:00 PM#, #12/22/2026 1:00:00 PM#, "Ručak", 1)
        c.DodajRedove(t.Select)
        c.Dispose()

        Using n As New Outlook.OutlookConnector
            For Each r As Data.DataRow In n.Planer.Rows
                Console.WriteLine("{0:g} - {1:g}  {2}  Vrsta {3}", r("DatumOd"), r("DatumDo"), r("Tekst"), r("Vrsta"))
            Next
        End Using
    End Sub
End Module
