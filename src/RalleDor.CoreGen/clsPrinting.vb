Imports System.Printing
Imports System.Runtime.InteropServices

Public Class clsPrinting

    Public Function GetPrintQueues() As List(Of clsPrintQueue)
        '-- get the list of Print Queues
        '-- DO NOT FORGET to add a reference 
        '-- to the .NET assembly System.Printing
        Using PrintServer As New LocalPrintServer
            Dim Queues As PrintQueueCollection = PrintServer.GetPrintQueues()

            Dim ls As New List(Of clsPrintQueue)
            Dim cpq As clsPrintQueue
            'Format the results the way we want it instead of how it comes out
            For Each pqTemp As PrintQueue In Queues
                cpq = New clsPrintQueue(pqTemp.Name, pqTemp)
                ls.Add(cpq)
            Next
            Return ls
        End Using
    End Function

    Public Function GetDefaultPrinterName() As String
        '-- good for Windows 7, it ain't perfect on Vista

        '-- tried the print server approach but it hangs up
        '-- So use System.Drawing.Printing instead
        '-- Does not require .NET assembly System.Printing
        Dim ps As System.Drawing.Printing.PrinterSettings = _
            New System.Drawing.Printing.PrinterSettings()
        Try
            Return ps.PrinterName
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Public Function GetDefaultPrinterQueue() As PrintQueue
        '-- this will not work if Windows is set to save the last active printer automatically
        '-- or in some plug-n-play cases
        Using PrintServer As New LocalPrintServer
            Return PrintServer.DefaultPrintQueue
        End Using
    End Function

End Class
