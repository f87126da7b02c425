' Scans the local network for instruments by probing many IPv4 addresses in parallel and counting
' those that answer as instruments. On load the form calls doit in counting mode to size the
' progress bar. A BackgroundWorker then calls doit again to queue PingIP on the thread pool for
' each address. Each probe reports progress to the UI thread, which decrements restCnt, advances
' the bar, writes pending log lines and updates the found count. The worker waits until restCnt
' reaches zero, and its completion closes the form.
Imports System.ComponentModel
Imports System.Threading
Imports System.Net.Sockets
Imports System.Net
Imports System.Windows.Forms
Imports DockingPC2.General

Public Class frmNetSearch
    Inherits System.Windows.Forms.Form

    Friend regIPs As New Collections.ArrayList
    ''' <summary>
    ''' foundIPs and foundINs are appended together under the foundIPs lock, so equal indexes belong
    ''' to the same probe.
    ''' </summary>
    Friend foundIPs As New Collections.ArrayList
    Friend regINs As New Collections.ArrayList
    Friend foundINs As New Collections.ArrayList
    Friend AddressGroup As New Collections.ArrayList

    Const foundMsg As String = " Instrument(s) found."

    Private hostname As String
    Private adrList() As IPAddress
    Private findCnt As Integer
    Private running As Boolean
    Private logs As New Collections.ArrayList
    ''' <summary>
    ''' Outstanding probes: doit adds one per queued address, and each progress report subtracts
    ''' one.
    ''' </summary>
    Private restCnt As Integer
    ''' <summary>
    ''' Index of the first entry in logs not yet written to the application log.
    ''' </summary>
    Private logCnt As Integer

    Private Sub frmNetSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        hostname = Dns.GetHostName
        adrList = Dns.GetHostAddresses(hostname)
        Me.Font = g_Setting.Font

        'Count registed Instruments and Others
        doit(True)

        ProgressBar1.Value = 0
        ' The counting pass walks the same addresses as the queuing pass, so its count is the
        ' number of progress steps to expect.
        ProgressBar1.Maximum = restCnt
        findCnt = 0
        lblFound.Text = "0 Instrument(s) found."

        foundIPs.Clear()
        foundINs.Clear()

        logCnt = 0
        running = True
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        'Find All Instruments and others.
        Try
            ' doit returns as soon as the work items are queued, not when the probes finish.
            doit(False)
            Debug.Print("ThreadPoolQueueing End.")
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

        ' all addresses Ping end.
        Do Until Thread.VolatileRead(restCnt) <= 0
            ' Polls every 100 ms until every queued probe has reported; only then does
            ' RunWorkerCompleted fire and close the form.
            System.Threading.Thread.Sleep(100)
        Loop
    End Sub

    Public Sub doit(ByVal CountOnly As Boolean)
        Dim cb As WaitCallback
        Try
            If CountOnly = False Then
                cb = AddressOf PingIP
            End If

            Dim PingIPs As New ArrayList
            Dim Others As New ArrayList

            ' Both passes start from zero, so the second pass recounts exactly what it queues.
            restCnt = 0
            For i = 0 To regIPs.Count - 1
                'Regsted Instruments
                Dim IP As String = CStr(regIPs(i))
                PingIPs.Add(IP)
                If CountOnly = False Then
                    ThreadPool.QueueUserWorkItem(cb, IP)
                End If
                Interlocked.Increment(restCnt)
            Next

            ' Others holds every address of each local IPv4 /24. It is used only to keep
            ' AddressGroup expansions from repeating addresses the final loop queues.
            For Each adr As IPAddress In AdrList
                If adr.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    Debug.Print(adr.ToString())
                    Dim adrBytes() As Byte
                    adrBytes = adr.GetAddressBytes()
                    Dim subIP, IP As String
                    subIP = CStr(adrBytes(0)) & "." & CStr(adrBytes(1)) & "." & CStr(adrBytes(2)) & "."

                    For j As Byte = 0 To 254
                        IP = subIP & CStr(j)
                        Others.Add(IP)
                    Next

                End If
            Next

            For i = 0 To AddressGroup.Count - 1
                'Regsted others
                For j = 0 To 254
                    Dim IP As String = AddressGroup(i).ToString.Replace("*", CStr(j))
                    If PingIPs.Contains(IP) = False AndAlso Others.Contains(IP) = False Then
                        PingIPs.Add(IP)
                        If CountOnly = False Then
                            ThreadPool.QueueUserWorkItem(cb, IP)
                        End If
                        Interlocked.Increment(restCnt)
                    End If
                Next

            Next

            For Each adr As IPAddress In AdrList
                'other IP
                If adr.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                    Debug.Print(adr.ToString())
                    Dim adrBytes() As Byte
                    adrBytes = adr.GetAddressBytes()
                    Dim subIP, IP As String
                    subIP = CStr(adrBytes(0)) & "." & CStr(adrBytes(1)) & "." & CStr(adrBytes(2)) & "."

                    For j As Byte = 0 To 254
                        ' The host's own address is not probed.
                        If j <> adrBytes(3) Then
                            IP = subIP & CStr(j)
                            If PingIPs.Contains(IP) = False Then
                                If CountOnly = False Then
                                    ThreadPool.QueueUserWorkItem(cb, IP)
                                End If
                                Interlocked.Increment(restCnt)
                            End If

                        End If
                    Next

                End If

            Next
        Catch ex As Exception
            MsgBox(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread. It reports -1 when nothing was found or the scan was aborted,
    ''' and otherwise the new entry's index in foundIPs.
    ''' </summary>
    Public Sub PingIP(ByVal IP As String)
        Dim found As Integer = -1
        Try
            If running = True Then

                Dim SDMstat As PingBravaniaStatus = mdlSMUSBVIEW.PingBRAVANIA(IP, Nothing)
                If SDMstat = PingBravaniaStatus.IsBravania Then
                    SyncLock foundIPs
                        found = foundIPs.Add(IP)
                        foundINs.Add(g_tmpSno)
                    End SyncLock

                End If
                ' logs is appended here and drained on the UI thread, so both sides take the same
                ' lock.
                SyncLock logs
                    logs.Add(IP & " " & g_tmpSno & " " & PingBravaniaMsg(SDMstat))
                End SyncLock

            End If
            ' Reporting even after an abort still lets restCnt reach zero, so the worker loop can
            ' end.
            BackgroundWorker1.ReportProgress(found)
        Catch ex As Exception
            g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        btnAbort.Enabled = False
        ' Probes that have not started yet skip the network check but still report, so the scan
        ' winds down quickly.
        running = False
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim Found As Integer = e.ProgressPercentage
        Interlocked.Decrement(restCnt)

        If running = True Then
            ' The bar and the log stop updating after an abort, while restCnt is still decremented
            ' above.
            ProgressBar1.Value += 1

            SyncLock logs
                While logs.Count > logCnt
                    g_AppLog.WriteLine(AppLog.EnumLogMode.RELEASE, CStr(logs(logCnt)))
                    logCnt += 1
                End While
            End SyncLock

        End If

        ' Index 0 is the first find, so the test is >= 0 and not > 0.
        If Found >= 0 Then
            findCnt += 1
            lblFound.Text = CStr(findCnt) & foundMsg
        End If
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Me.Close()
    End Sub
End Class
