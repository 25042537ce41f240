' Stand-in for Outlook and its interop assembly, which cannot run here (no Office, no COM).
' It keeps one calendar in memory for the process and holds only what OutlookConnector calls.

Public Enum OlDefaultFolders
    olFolderCalendar
End Enum

Public Enum OlImportance
    olImportanceLow = 0
    olImportanceNormal = 1
    olImportanceHigh = 2
End Enum

Public Class Application
    Public Function GetNamespace(ByVal Type As String) As [NameSpace]
        Return New [NameSpace]
    End Function
    Public Sub Quit()
    End Sub
End Class

Public Class ApplicationClass
    Inherits Application
    ' False stands for a machine without Outlook; only a test sets it.
    Public Shared Property Installed As Boolean = True
    Sub New()
        If Not Installed Then Throw New System.Runtime.InteropServices.COMException("Outlook is not installed.")
    End Sub
End Class

Public Class [NameSpace]
    ' The store outlives one connection, so every Application sees the same calendar.
    Shared ReadOnly Calendar As New MAPIFolder
    Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
        Return Calendar
    End Function
End Class

Public Class MAPIFolder
    Public ReadOnly Property Items As New Items
End Class

Public Class Items
    Private ReadOnly Saved As New List(Of AppointmentItem)
    Public Function Add() As AppointmentItem
        Return New AppointmentItem(Saved)
    End Function
    Public ReadOnly Property Count As Integer
        Get
            Return Saved.Count
        End Get
    End Property
    ' Counts from 1, as Outlook's collections do.
    Default Public ReadOnly Property Item(ByVal Index As Integer) As AppointmentItem
        Get
            Return Saved(Index - 1)
        End Get
    End Property
End Class

Public Class AppointmentItem
    Private ReadOnly Calendar As List(Of AppointmentItem)
    Friend Sub New(ByVal Calendar As List(Of AppointmentItem))
        Me.Calendar = Calendar
    End Sub
    Public Property Subject As String
    Public Property Body As String
    Public Property Importance As OlImportance = OlImportance.olImportanceNormal
    Public Property Start As Date
    Public Property [End] As Date
    Public ReadOnly Property EntryID As String
    Public Sub Save()
        If _EntryID Is Nothing Then
            _EntryID = Guid.NewGuid.ToString("N")
            Calendar.Add(Me)
        End If
    End Sub
End Class
