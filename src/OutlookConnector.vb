''' <summary>
''' Mirrors the user's default Outlook calendar into an in-memory DataTable and writes DataTable
''' rows back as new calendar appointments through Outlook COM interop. The constructor builds the
''' tables, starts Outlook and immediately loads every calendar item into Planer. DodajRedove goes
''' the other way, creating one appointment per supplied row. The byte column Vrsta is mapped to
''' Outlook importance in both directions, so 2 is high, 1 is normal and anything else is low.
''' Dispose quits the Outlook instance and disposes both tables.
''' </summary>
Public Class OutlookConnector
    Implements IDisposable

    ''' <summary>
    ''' Created with no columns; the comment below says contacts share IDs with planner activities.
    ''' </summary>
    Dim _Kontakti As Data.DataTable
    Dim _Planer As Data.DataTable
    Dim OutlookApp As Microsoft.Office.Interop.Outlook.Application
    ''' <summary>
    ''' Set only once the Outlook application object has been created, and exposed through Alive.
    ''' </summary>
    Dim imaOutlook As Boolean
    Private Function InicijalizirajTablice() As Byte
        'kreiraj kolone planera

        _Planer = New Data.DataTable("Planer")
        With _Planer.Columns
            .Add("ID", GetType(String))
            .Add("DatumOd", GetType(Date))
            .Add("DatumDo", GetType(Date))
            .Add("Tekst", GetType(String))
            .Add("Vrsta", GetType(Byte))
        End With

       
        'kontakti imaju isti id kao njihove odgovarajuće aktivnosti u planeru
        _Kontakti = New Data.DataTable("Kontakti")

    End Function
    Sub New(Optional ByVal JePlaner As Boolean = True)
        'inicijalizacija planera
        'jePlaner govori funkciji popuni koju tablicu popunjava

        Try
            ' Tables are built before Outlook is touched, so Planer and Kontakti exist even when
            ' creating Outlook fails.
            InicijalizirajTablice()
            OutlookApp = New Microsoft.Office.Interop.Outlook.ApplicationClass
            ' Set before Popuni runs, so Alive already reports True once Outlook starts, whatever
            ' the calendar load does afterwards.
            imaOutlook = True
            Popuni()
        Catch ex As Exception
            'nije instaliran outlook
        End Try


    End Sub
    Public Function DodajRedove(ByVal redovi() As Data.DataRow) As Boolean

        Dim ns As Microsoft.Office.Interop.Outlook.NameSpace
        Dim fl As Microsoft.Office.Interop.Outlook.MAPIFolder
        Dim d As Microsoft.Office.Interop.Outlook.AppointmentItem
        Try
            ns = OutlookApp.GetNamespace("MAPI")
            fl = ns.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar)
            If Not fl Is Nothing Then
                ' Each row needs Tekst, Vrsta, DatumOd and DatumDo. A failed conversion jumps to
                ' the catch, and appointments already saved stay in the calendar.
                For i As Integer = 0 To redovi.Length - 1

                    d = fl.Items.Add
                    If Not d Is Nothing Then
                        With d
                            .Body = redovi(i)("Tekst").ToString
                            .Subject = redovi(i)("Tekst").ToString
                            ' Example: Vrsta 5 falls to the else branch and becomes low
                            ' importance, which Popuni would read back as 0.
                            Select Case CInt(redovi(i)("Vrsta"))
                                Case 1
                                    .Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal
                                Case 2
                                    .Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh
                                Case Else
                                    .Importance = Microsoft.Office.Interop.Outlook.OlImportance.olImportanceLow
                            End Select

                            .Start = redovi(i)("DatumOd")
                            .End = redovi(i)("DatumDo")
                            .Save()
                        End With
                    End If
                Next
            End If
            ' Also returned when the calendar folder is Nothing and no appointment was added.
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        Finally
            ns = Nothing
            fl = Nothing
            d = Nothing

        End Try

    End Function
    Private Function Popuni() As Byte

        Dim ns As Microsoft.Office.Interop.Outlook.NameSpace
        ns = OutlookApp.GetNamespace("MAPI")
        Dim fl As Microsoft.Office.Interop.Outlook.MAPIFolder
        fl = ns.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar)

        Dim drRed As Data.DataRow
        drRed = Nothing
        Try
            Dim app As Microsoft.Office.Interop.Outlook.AppointmentItem

            ' Outlook item collections are indexed from 1, hence 1 To Count.
            For i As Integer = 1 To fl.Items.Count

                ' An item that is not an appointment fails this assignment. The catch then ends
                ' the loop, keeping only the rows added so far.
                app = fl.Items(i)
                drRed = _Planer.NewRow
                drRed("ID") = app.EntryID
                drRed("DatumOd") = app.Start
                drRed("DatumDo") = app.End
                drRed("Tekst") = app.Subject
                ' Reverse of the mapping in DodajRedove. Low importance and any other value both
                ' become 0.
                Select Case app.Importance
                    Case Microsoft.Office.Interop.Outlook.OlImportance.olImportanceHigh
                        drRed("Vrsta") = CByte(2)
                    Case Microsoft.Office.Interop.Outlook.OlImportance.olImportanceNormal
                        drRed("Vrsta") = CByte(1)
                    Case Else
                        drRed("Vrsta") = CByte(0)
                End Select

                ' Rows whose Tekst holds DBNull are skipped rather than added.
                If Not drRed("Tekst").Equals(DBNull.Value) Then
                    _Planer.Rows.Add(drRed)
                End If

            Next
        Catch ex As Exception
        Finally

        End Try

    End Function
    Public Property Alive() As Boolean
        Get
            Return imaOutlook
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Public Property Kontakti() As Data.DataTable
        Get
            Return _Kontakti
        End Get
        Set(ByVal value As Data.DataTable)

        End Set
    End Property
    Public Property Planer() As Data.DataTable
        Get
            Return _Planer
        End Get
        Set(ByVal value As Data.DataTable)

        End Set
    End Property

    Dim disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' disposedValue makes repeated calls do nothing, so Quit and the table disposal run once.
    ''' Errors from Quit are swallowed so the tables are still disposed.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If Not OutlookApp Is Nothing Then
                Try
                    OutlookApp.Quit()
                    OutlookApp = Nothing
                Catch ex As Exception

                End Try

            End If

            _Planer.Dispose()
            _Kontakti.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' No finalizer is declared here, so this call only affects a finalizer a derived class
        ' might add.
        GC.SuppressFinalize(Me)
    End Sub
End Class
