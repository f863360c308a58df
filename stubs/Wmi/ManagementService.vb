' Stand-in for the system's management service (WMI, moniker "winmgmts"), which this machine lacks.
' Only the printer query that PrintingUi.PrintDialog runs: one object per installed printer, with
' the members the dialog reads, taken from CUPS ("lpoptions -p NAME").
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Namespace Wmi
<ProgId("winmgmts")>
Public Class ManagementService
    ''' <summary>The installed printers for "SELECT * FROM Win32_Printer"; any other class is refused.</summary>
    Public Function ExecQuery(ByVal query As String) As Object
        If Not query.Trim().EndsWith("FROM Win32_Printer", StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Invalid class", "query")
        End If
        Dim printers As New List(Of Win32Printer)
        For Each name As String In PrinterSettings.InstalledPrinters
            printers.Add(New Win32Printer(name, ReadCupsOptions(name)))
        Next
        Return printers
    End Function

    ''' <summary>The printer's options as lpoptions prints them: name=value, values quoted or escaped as in a shell.</summary>
    Private Shared Function ReadCupsOptions(ByVal printerName As String) As Dictionary(Of String, String)
        Dim start As New ProcessStartInfo("lpoptions", "-p """ & printerName & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
        Dim text As String
        Using lp As Process = Process.Start(start)
            text = lp.StandardOutput.ReadToEnd()
            lp.WaitForExit()
        End Using
        Dim options As New Dictionary(Of String, String)
        Dim word As New Text.StringBuilder
        Dim quote As Char = Nothing
        Dim i As Integer = 0
        Do While i <= text.Length
            Dim c As Char = If(i < text.Length, text(i), " "c)
            If c = "\"c AndAlso i + 1 < text.Length Then
                i += 1
                word.Append(text(i))
            ElseIf quote <> Nothing Then
                If c = quote Then quote = Nothing Else word.Append(c)
            ElseIf c = "'"c OrElse c = """"c Then
                quote = c
            ElseIf Char.IsWhiteSpace(c) Then
                Dim pair() As String = word.ToString().Split(New Char() {"="c}, 2)
                If pair(0) <> "" Then options(pair(0)) = If(pair.Length = 2, pair(1), "")
                word.Clear()
            Else
                word.Append(c)
            End If
            i += 1
        Loop
        Return options
    End Function
End Class

''' <summary>One printer of the Win32_Printer query.</summary>
Public Class Win32Printer
    Public ReadOnly Name As String
    ''' <summary>CUPS printer-state 3 idle, 4 processing, 5 stopped as Win32_Printer's 3 Idle, 4 Printing, 7 Offline; else 2 Unknown.</summary>
    Public ReadOnly PrinterStatus As Integer
    Public ReadOnly DriverName As String
    Public ReadOnly PortName As String
    Public ReadOnly Comment As String

    Public Sub New(ByVal name As String, ByVal options As Dictionary(Of String, String))
        Me.Name = name
        Dim state As String = Nothing
        options.TryGetValue("printer-state", state)
        Select Case state
            Case "3" : PrinterStatus = 3
            Case "4" : PrinterStatus = 4
            Case "5" : PrinterStatus = 7
            Case Else : PrinterStatus = 2
        End Select
        options.TryGetValue("printer-make-and-model", DriverName)
        options.TryGetValue("device-uri", PortName)
        options.TryGetValue("printer-info", Comment)
    End Sub
End Class
End Namespace
