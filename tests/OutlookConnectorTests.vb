' The stand-in's calendar and setting are shared in the process: these tests stay in one class,
' which xunit does not run in parallel.
Public Class OutlookConnectorTests

    ''' <summary>
    ''' Saves an appointment straight into the shared calendar without the connector. Start is today
    ''' plus the importance in days (High, 2, gives two days ahead). Save assigns the EntryID that
    ''' tests use to find the matching Planer row.
    ''' </summary>
    Private Shared Function Spremi(ByVal tekst As String, ByVal vaznost As OlImportance) As AppointmentItem
        Dim d As AppointmentItem = New ApplicationClass().GetNamespace("MAPI").GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items.Add()
        d.Subject = tekst
        d.Importance = vaznost
        d.Start = Date.Today.AddDays(vaznost)
        d.End = d.Start.AddHours(1)
        d.Save()
        Return d
    End Function

    ''' <summary>
    ''' The row comes from NewRow but is never added to t, so t stays empty. vrsta is Object so that
    ''' DBNull.Value can be passed.
    ''' </summary>
    Private Shared Function Red(ByVal t As Data.DataTable, ByVal tekst As String, ByVal vrsta As Object) As Data.DataRow
        Dim r = t.NewRow
        r("Tekst") = tekst
        r("Vrsta") = vrsta
        r("DatumOd") = #12/20/2026 2:30:00 PM#
        r("DatumDo") = #12/20/2026 4:00:00 PM#
        Return r
    End Function

    ' DodajRedove must fail and show its message box, which a background thread closes.
    Private Shared Sub NeUspijeSPorukom(ByVal c As Outlook.OutlookConnector, ByVal redovi() As Data.DataRow)
        Dim prikazana As Boolean, gotovo As Boolean
        Dim zatvarac As New Threading.Thread(
            Sub()
                Do Until gotovo
                    ' ToArray snapshots OpenForms, since closing a form changes that collection
                    ' while it is enumerated; Invoke runs Close on the form's own thread.
                    For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                        prikazana = True
                        f.Invoke(Sub() f.Close())
                    Next
                    Threading.Thread.Sleep(50)
                Loop
            End Sub)
        zatvarac.Start()
        ' DodajRedove blocks here while its message box is open, until the closer thread shuts it.
        Assert.False(c.DodajRedove(redovi))
        ' Set only after DodajRedove returns, so the closer keeps polling until then; Join waits
        ' for it to stop.
        gotovo = True
        zatvarac.Join()
        Assert.True(prikazana)
    End Sub

    <Fact>
    Public Sub NewReadsCalendarIntoPlaner()
        ' Has no subject, and its EntryID is expected to be absent from Planer.
        Dim bezNaslova = Spremi(Nothing, OlImportance.olImportanceHigh)
        Dim stavke = {Spremi("Niska", OlImportance.olImportanceLow), Spremi("Obična", OlImportance.olImportanceNormal), Spremi("Visoka", OlImportance.olImportanceHigh)}
        Using c As New Outlook.OutlookConnector
            Assert.True(c.Alive)
            For Each d In stavke
                Dim r = Assert.Single(c.Planer.Select("ID = '" & d.EntryID & "'"))
                ' Vrsta holds the importance as a Byte: Low 0, Normal 1, High 2.
                Assert.Equal({d.Start, d.End, d.Subject, CByte(d.Importance)}, {r("DatumOd"), r("DatumDo"), r("Tekst"), r("Vrsta")})
            Next
            Assert.Empty(c.Planer.Select("ID = '" & bezNaslova.EntryID & "'"))
        End Using
    End Sub

    <Fact>
    Public Sub DodajRedoveSavesRowsAsAppointments()
        ' A unique prefix keeps these rows apart from other tests' rows in the shared calendar.
        Dim tekst = Guid.NewGuid.ToString
        Using c As New Outlook.OutlookConnector
            Dim t = c.Planer.Clone
            Assert.True(c.DodajRedove({Red(t, tekst & 1, 1), Red(t, tekst & 2, 2), Red(t, tekst & 7, 7)}))
        End Using
        ' A fresh connector reads the calendar again, so this checks what was saved.
        Using c As New Outlook.OutlookConnector
            ' Pairs of text suffix and expected Vrsta; 7 lies outside 0 to 2 and is expected back
            ' as 0.
            For Each p In {({1, 1}), ({2, 2}), ({7, 0})}
                Dim r = Assert.Single(c.Planer.Select("Tekst = '" & tekst & p(0) & "'"))
                Assert.Equal({#12/20/2026 2:30:00 PM#, #12/20/2026 4:00:00 PM#, CByte(p(1))}, {r("DatumOd"), r("DatumDo"), r("Vrsta")})
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DodajRedoveKeepsRowsBeforeAFailingOne()
        Dim tekst = Guid.NewGuid.ToString
        Using c As New Outlook.OutlookConnector
            ' The second row's DBNull Vrsta is expected to fail after the first row is saved.
            NeUspijeSPorukom(c, {Red(c.Planer, tekst & "dobar", 1), Red(c.Planer, tekst & "los", DBNull.Value)})
        End Using
        Using c As New Outlook.OutlookConnector
            Assert.Single(c.Planer.Select("Tekst = '" & tekst & "dobar'"))
            Assert.Empty(c.Planer.Select("Tekst = '" & tekst & "los'"))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutOutlookTablesStayAndNothingIsSaved()
        ' Makes the ApplicationClass constructor throw; Finally restores it so later tests find
        ' Outlook.
        ApplicationClass.Installed = False
        Try
            Dim c As New Outlook.OutlookConnector
            Assert.False(c.Alive)
            Assert.Equal({"ID", "DatumOd", "DatumDo", "Tekst", "Vrsta"}, c.Planer.Columns.Cast(Of Data.DataColumn).Select(Function(k) k.ColumnName))
            Assert.Empty(c.Planer.Rows)
            Assert.NotNull(c.Kontakti)
            ' Even with no Outlook, DodajRedove is expected to return False and show its message.
            NeUspijeSPorukom(c, {Red(c.Planer, "x", 1)})
            c.Dispose()
        Finally
            ApplicationClass.Installed = True
        End Try
    End Sub
End Class
