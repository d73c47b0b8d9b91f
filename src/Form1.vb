Imports System.IO
Imports System.Net

Public Class Form1
    Private WithEvents webclient1 As New Net.WebClient
    ''' <summary>
    ''' Writer used only by client_DownloadCompleted, to rewrite the local version file after a
    ''' download succeeds.
    ''' </summary>
    Dim oWrite As StreamWriter
    ''' <summary>
    ''' Raw text of the local version.ini. It is expected in the form "version|&lt;value&gt;", and
    ''' only the part after the '|' is compared.
    ''' </summary>
    Dim versioncurrent As String = ""
    ''' <summary>
    ''' Holds the server's raw version.ini text at first. Just before a download starts it is
    ''' overwritten with only its second field, and client_DownloadCompleted depends on that
    ''' reassignment when it writes the file back.
    ''' </summary>
    Dim versionsite As String = ""
    ''' <summary>
    ''' Reads the local version and offers to stop any running copy of the target program. It then
    ''' fetches the server's version.ini and either downloads the new executable asynchronously or
    ''' launches the installed one and exits. Network or format failures start Timer1, whose Tick
    ''' handler repeats the check.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' Without the local file there is no version to compare, so the update is skipped and
            ' only an error box is shown.
            If (IO.File.Exists(My.Application.Info.DirectoryPath & "\version.ini")) Then

                Using sr As New IO.StreamReader(My.Application.Info.DirectoryPath & "\version.ini")
                    versioncurrent = sr.ReadToEnd

                End Using


                ' The executable is overwritten in place, so a running instance must be stopped
                ' first. When none is running, the Else branch runs the same check without asking.
                If Process.GetProcessesByName("SellerStatement").Length > 0 Then

                    Dim answer As DialogResult = MessageBox.Show("พบโปรแกรม SellerStatement กำลังเปิดอยู่ คุณต้องการปิดมันหรือไม่?", "Auto Update", MessageBoxButtons.OKCancel)
                    ' Cancel quits the updater and leaves the program untouched.
                    If answer = DialogResult.Cancel Then
                        Application.Exit()
                    ElseIf answer = DialogResult.OK Then
                        Dim myProcess() As Process = Process.GetProcessesByName("SellerStatement")
                        ' The Exit For at the end of this body makes the outer loop run once. The
                        ' inner loop kills every matching process and waits for each one, so the
                        ' file is released before the download.
                        For Each curProcess As Process In myProcess
                            Try

                                For Each runningProcess As Process In myProcess
                                    runningProcess.Kill()
                                    runningProcess.WaitForExit()
                                Next
                                Try
                                    Using client As New WebClient
                                        ' UpdateServer is joined to the file name with no
                                        ' separator added, so the setting must end with one.
                                        versionsite = client.DownloadString(My.Settings.UpdateServer & "version.ini")
                                    End Using

                                    ' For example, a server file "version|1.2" and a local
                                    ' "version|1.1" give siteParts(1) = "1.2" and currentParts(1)
                                    ' = "1.1". These differ, so a download starts.
                                    Dim siteParts() As String = versionsite.Split("|")

                                    Dim currentParts() As String = versioncurrent.Split("|")


                                    If siteParts(0) = "version" Then
                                        ' Versions are compared only for inequality, not ordered,
                                        ' so any difference counts as an update. A local file with
                                        ' no '|' makes currentParts(1) throw, and the Catch turns
                                        ' that into a retry.
                                        If siteParts(1) <> currentParts(1) Then
                                            versionsite = siteParts(1)

                                            ' Each download gets a new client. This method returns
                                            ' while the download runs, and the completion handler
                                            ' finishes the job.
                                            Dim client1 As New System.Net.WebClient()
                                            AddHandler client1.DownloadProgressChanged, AddressOf client_ProgressChanged
                                            AddHandler client1.DownloadFileCompleted, AddressOf client_DownloadCompleted
                                            client1.DownloadFileAsync(New Uri(My.Settings.UpdateServer & "SellerStatement.exe"), My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                                            FlatLabel1.Text = "ดาวน์โหลดเวอร์ชั่นใหม่.."

                                        Else
                                            FlatLabel1.Text = "เวอร์ชั่นล่าสุดแล้ว"
                                            FlatProgressBar1.Value = 100
                                            ' Already up to date, so the installed program starts
                                            ' and the updater closes.
                                            Process.Start(My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                                            Application.Exit()
                                        End If

                                    Else
                                        ' A reply whose first field is not "version" is treated
                                        ' like a network failure and retried through Timer1.
                                        FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
                                        Timer1.Start()
                                    End If


                                Catch ex As Exception
                                    FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.." & ex.Message
                                    Timer1.Start()
                                End Try


                            Catch ex As Exception
                                ' Only exceptions from killing processes reach here, and this path
                                ' schedules no retry.
                                FlatLabel1.Text = ex.Message
                            End Try

                            Exit For
                        Next

                    End If


                Else

                    Try

                        Using client As New WebClient
                            versionsite = client.DownloadString(My.Settings.UpdateServer & "version.ini")
                        End Using

                        Dim siteParts() As String = versionsite.Split("|")

                        Dim currentParts() As String = versioncurrent.Split("|")


                        If siteParts(0) = "version" Then
                            If siteParts(1) <> currentParts(1) Then
                                versionsite = siteParts(1)

                                Dim client1 As New System.Net.WebClient()
                                AddHandler client1.DownloadProgressChanged, AddressOf client_ProgressChanged
                                AddHandler client1.DownloadFileCompleted, AddressOf client_DownloadCompleted
                                client1.DownloadFileAsync(New Uri(My.Settings.UpdateServer & "SellerStatement.exe"), My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                                FlatLabel1.Text = "ดาวน์โหลดเวอร์ชั่นใหม่.."

                            Else
                                FlatLabel1.Text = "เวอร์ชั่นล่าสุดแล้ว"
                                FlatProgressBar1.Value = 100
                                Process.Start(My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                                Application.Exit()
                            End If

                        Else
                            FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
                            Timer1.Start()
                        End If


                    Catch ex As Exception
                        FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.." & ex.Message
                        Timer1.Start()
                    End Try


                End If

            Else
                ' A missing local file ends the update; no retry is scheduled.
                MessageBox.Show("ขออภัย ไม่สามารถเวอร์ชั่นฝั่งโปรแกรมได้ กรุณาติดตั้งใหม่อีกครั้ง", "โปรแกรมผิดพลาด", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If


        Catch ex As Exception
            FlatLabel1.Text = ex.Message
        End Try
    End Sub

    Public Sub client_ProgressChanged(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)

        ' Any exception is swallowed so that a progress event never interrupts the download. One
        ' example is converting an infinite or NaN percentage to Integer when the total size is
        ' zero.
        Try
            Dim bytesReceived As Double = e.BytesReceived
            Dim totalBytesToReceive As Double = e.TotalBytesToReceive
            ' Doubles keep the division fractional; for example, 512 of 2048 bytes gives 25.
            Dim percentage As Double = (bytesReceived / totalBytesToReceive) * 100

            ' Truncation drops the fraction, so 99.9 shows as 99 until the last chunk arrives.
            FlatProgressBar1.Value = Math.Truncate(percentage)
            FlatLabel1.Text = "กำลังดาน์โหลด.."
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs when DownloadFileAsync finishes. It records the new version and hands over to the
    ''' downloaded program only when the download succeeded.
    ''' </summary>
    Private Sub client_DownloadCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Try
            ' A failed or cancelled download leaves version.ini unchanged, so the retry started
            ' here still sees the old version and downloads again.
            If e.Error IsNot Nothing OrElse e.Cancelled Then
                FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
                Timer1.Start()
                Return
            End If
            ' versionsite holds only the server's version field at this point, so this writes, for
            ' example, "version|1.2", the same format the comparisons split.
            oWrite = New StreamWriter(My.Application.Info.DirectoryPath & "\version.ini")
            oWrite.Write("version|" & versionsite)
            oWrite.Close()

            FlatLabel1.Text = "ดาวน์โหลดเสร็จสิ้น"
            ' Launches the freshly written executable, then closes the updater.
            Process.Start(My.Application.Info.DirectoryPath & "\SellerStatement.exe")
            Application.Exit()

        Catch ex As Exception
            FlatLabel1.Text = ex.Message
        End Try



    End Sub

    Private Sub FlatClose1_Click(sender As System.Object, e As System.EventArgs) Handles FlatClose1.Click
        ' The skin's close button ends the whole updater.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Retry path that repeats Form1_Load's comparison without the running-process prompt. Stopping
    ''' the timer first means a slow check is not started again while it runs.
    ''' </summary>
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Try


            ' Each tick rereads both files, so a change on either side is picked up.
            If (IO.File.Exists(My.Application.Info.DirectoryPath & "\version.ini")) Then


                Using client As New WebClient
                    versionsite = client.DownloadString(My.Settings.UpdateServer & "version.ini")
                End Using

                Using sr As New IO.StreamReader(My.Application.Info.DirectoryPath & "\version.ini")
                    versioncurrent = sr.ReadToEnd

                End Using


                Dim siteParts() As String = versionsite.Split("|")

                Dim currentParts() As String = versioncurrent.Split("|")


                If siteParts(0) = "version" Then
                    If siteParts(1) <> currentParts(1) Then
                        versionsite = siteParts(1)

                        Dim client1 As New System.Net.WebClient()
                        AddHandler client1.DownloadProgressChanged, AddressOf client_ProgressChanged
                        AddHandler client1.DownloadFileCompleted, AddressOf client_DownloadCompleted
                        client1.DownloadFileAsync(New Uri(My.Settings.UpdateServer & "SellerStatement.exe"), My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                        FlatLabel1.Text = "ดาวน์โหลดเวอร์ชั่นใหม่.."

                    Else
                        FlatLabel1.Text = "เวอร์ชั่นล่าสุดแล้ว"
                        FlatProgressBar1.Value = 100
                        Process.Start(My.Application.Info.DirectoryPath & "\SellerStatement.exe")
                        Application.Exit()
                    End If

                Else
                    FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
                    Timer1.Start()
                End If


            Else
                ' A missing local file stops the retries, because the timer is not restarted here.
                MessageBox.Show("ขออภัย ไม่สามารถเวอร์ชั่นฝั่งโปรแกรมได้ กรุณาติดตั้งใหม่อีกครั้ง", "โปรแกรมผิดพลาด", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            ' Any exception, including a malformed version file or a network error, schedules
            ' another attempt.
            FlatLabel1.Text = "ไม่สามารถเช็คเวอร์ชั่นได้ กำลังลองใหม่อีกครั้ง.."
            Timer1.Start()
        End Try


    End Sub

End Class
