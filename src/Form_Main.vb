Imports System.ComponentModel
Imports System.Net
Imports System.Text
Public Class Form_Main

#Region "Declarations"

    Public Const url_update As String = "http://updater.example/files/server/update.xml"
    Public Const url_server As String = "http://updater.example/files/server/RemoteControlServer.exe"
    Public Const url_beta As String = "http://updater.example/files/server/RemoteControlServerBeta.exe"
    ''' <summary>
    ''' Click counter for Label_Update. It resets to zero on the fifth click, so it never passes 5.
    ''' </summary>
    Private count As Byte = 0
    ''' <summary>
    ''' True only while showDialog has a message box open on the UI thread.
    ''' </summary>
    Public dialogActive As Boolean = False

    ''' <summary>
    ''' Lets closeUpdater and showDialog re-invoke themselves on the UI thread when called from the
    ''' download thread.
    ''' </summary>
    Private Delegate Sub closeUpdaterDelegate()
    Private Delegate Sub showDialogDelegate(title As String, message As String)

#End Region

#Region "Methods"


#Region "Download and Install"

    ''' <summary>
    ''' Start downloading and installing the latest version
    ''' </summary>
    Private Sub btn_download_Click(sender As System.Object, e As System.EventArgs) Handles btn_download.Click
        downloadUpdate(False)
    End Sub

    ''' <summary>
    ''' Start downloading and installing the latest version
    ''' </summary>
    Public Sub downloadUpdate(beta As Boolean)
        ' A disabled button means a download is in progress. showDialog re-enables it after an
        ' error; on success the application exits instead.
        If Not btn_download.Enabled Then Exit Sub
        btn_download.Enabled = False
        log("Downloading...")
        ' The download runs on its own thread so the form stays responsive. That thread reaches
        ' the UI only through log, showDialog and closeUpdater, which marshal to the UI thread.
        Dim thread As New Threading.Thread(Sub() downloadUpdateThread(beta))
        thread.Start()
    End Sub

    ''' <summary>
    ''' Start downloading and installing the latest version.
    ''' </summary>
    Private Sub downloadUpdateThread(beta As Boolean)
        ' The installed server lives in a fixed folder under the roaming application data
        ' directory.
        Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Remote Control Server\Remote Control Server.exe"
        ' Holds the old executable's bytes so that the catch block can write them back if the
        ' download or launch fails.
        Dim current As Byte() = Nothing
        Try
            If My.Computer.FileSystem.FileExists(path) Then
                Try
                    current = My.Computer.FileSystem.ReadAllBytes(path)
                    ' The two-argument DownloadFile does not overwrite an existing file, so the
                    ' old copy must be removed first.
                    My.Computer.FileSystem.DeleteFile(path)
                Catch ex As Exception
                    showDialog("Error", "Removing the current server failed. You may not have the sufficient rights, please start this tool as Administrator. Also make sure that the server is not currently running.")
                    ' Nothing is restored here because the delete did not go through.
                    Exit Sub
                End Try
            End If
            If beta Then
                My.Computer.Network.DownloadFile(url_beta, path)
            Else
                My.Computer.Network.DownloadFile(url_server, path)
            End If
            ' Launches the freshly downloaded server, then quits the updater.
            Process.Start(path)
            closeUpdater()
        Catch ex As Exception
            ' Writes the previous executable back over any partial file, with append off. If no
            ' server existed before, nothing is written.
            If current IsNot Nothing Then My.Computer.FileSystem.WriteAllBytes(path, current, False)
            showDialog("Error", "Downloading the latest server failed. You may not have the sufficient rights, please start this tool as Administrator." + vbCrLf + ex.ToString())
        End Try
    End Sub
#End Region

    Public Sub showDialog(title As String, message As String)
        Try
            If Me.InvokeRequired Then
                ' Invoke blocks the calling thread until the user closes the message box.
                Me.Invoke(New showDialogDelegate(AddressOf showDialog), {title, message})
            Else
                dialogActive = True
                MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.None)
                ' Re-enables the button so the user can retry after an error.
                btn_download.Enabled = True
                dialogActive = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub closeUpdater()
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New closeUpdaterDelegate(AddressOf closeUpdater))
            Else
                ' Exits the whole application, not just this form.
                Application.Exit()
            End If
        Catch ex As Exception
            Return
        End Try
    End Sub

#Region "Update functions"

    Private Sub Form_Main_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Size = Me.MinimumSize
        ' Sets the height to 450 so the log label is visible.
        showLog()
        ' The update check runs on the worker thread, and its log calls marshal back to the form.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub showLog()
        Me.Size = New Size(Me.MinimumSize.Width, 450)
    End Sub

    ''' <summary>
    ''' Check for an update
    ''' </summary>
    Private Sub UpdateCheck()
        ' If the request fails, the error is logged and source is empty. Each value is then empty,
        ' and the following log lines show blank fields.
        Dim source As String = getWebRequest(url_update)
        Dim code As String = getValue("versioncode", source)
        Dim text As String = getValue("versionname", source)
        Dim time As String = getValue("releasedate", source)
        Dim changelog = getValue("changelog", source).Replace(vbTab, " ")
        log("Latest version: " + text)
        log("Release date: " + time)
        log("Changelog: " + changelog)
    End Sub

    ''' <summary>
    ''' Extract a value from an xml tag
    ''' </summary>
    ''' <param name="tag">the name of the xml tag</param>
    ''' <param name="source">the string to extract values from</param>
    Public Function getValue(tag As String, source As String) As String
        Dim result As String = source
        Try
            ' The match is case-sensitive and finds the first occurrence of the tag text anywhere
            ' in source.
            If Not source.Contains(tag) Then Return ""
            ' Skips the tag name plus one character for the closing bracket. For example, with tag
            ' "versionname" in "<versionname>1.2</versionname>", IndexOf gives 1, plus 11, plus 1
            ' gives 13, which is where "1.2" starts.
            Dim start = result.IndexOf(tag) + tag.Length + 1
            result = source.Substring(start)
            ' Takes the text up to the next closing tag, giving "1.2" in that example. If no "</"
            ' follows, Substring gets -1 and throws, so the catch returns "".
            Dim [end] = result.IndexOf("</")
            result = result.Substring(0, [end])
        Catch ex As Exception
            result = ""
        End Try
        Return result
    End Function

#End Region

#Region "Log"
    ''' <summary>
    ''' Creates a WebClient object that's set to UTF8 and loads a webpage
    ''' </summary>
    ''' <param name="url">the url to load</param>
    Public Function getWebRequest(url As String)
        ' The Using block disposes the client on both the return and the error path.
        Using client As New WebClient
            client.Encoding = Encoding.UTF8
            Try
                Return client.DownloadString(url)
            Catch ex As Exception
                log("Checking for updates failed: " + ex.Message)
                Return ""
            End Try
        End Using
    End Function

    Public Delegate Sub logCallback(ByVal message As String)
    ''' <summary>
    ''' Log a message
    ''' </summary>
    ''' <param name="message">message to log</param>
    Private Sub log(message As String)
        ' log can be called from the worker thread or the download thread; those calls are
        ' forwarded to the UI thread.
        If Label_log.InvokeRequired Then
            Dim d As New logCallback(AddressOf log)
            Me.Invoke(d, New Object() {message})
        Else
            ' Appends one line at a time, so the label holds the full history of messages.
            Label_log.Text &= message + vbCrLf
        End If
    End Sub

#End Region

#Region "Background Worker"

    Private Sub BackgroundWorker1_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        UpdateCheck()
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Runs on the UI thread once the check has finished, whether or not it succeeded.
        showLog()
    End Sub

#End Region


    ''' <summary>
    ''' Start the beta download on 5 clicks
    ''' </summary>
    Private Sub Label_Update_Click(sender As System.Object, e As System.EventArgs) Handles Label_Update.Click
        'count clicks
        count += 1
        'check count
        If count = 5 Then
            'start download
            downloadUpdate(True)
            ' Resetting here means every fifth click starts another beta download attempt.
            ' downloadUpdate ignores the request while a download is running.
            count = 0
        End If
    End Sub

#End Region

End Class
