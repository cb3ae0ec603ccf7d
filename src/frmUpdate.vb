Option Explicit On

Imports System
Imports System.Net
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Reflection
Imports SAP_B1_UPDATE.EWS
Imports System.Runtime.InteropServices

Partial Public Class frmUpdate

    ' Download variables
    Private intEWS As Integer
    Private realSize As System.Drawing.Size
    Private m_req As HttpWebRequest
    Private m_resp As HttpWebResponse
    Private m_fs As FileStream
    Private dataBuffer() As Byte
    Private Const DataBlockSize As Integer = 65536
    Private m_Status As String
    ' Update URL
    Private strWSUrl As String
    Private UpdateUrl As String
    Private UpdateFileUrl As String = "SAP_B1.exe"
    ' Progress Bar
    Private pbVal As Integer
    Dim maxVal As Integer
    Private strIniPath As String = GetCurrentDirectory() & "\EBI.ini"
    Private blnAllDone As Boolean
    Private blnYeni As Boolean

    Private EWS As FENBEDOR_SapB1_WS_Service

    ''' <summary>
    ''' Entry point: runs the form's message loop. Loading the form starts the whole update chain.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New frmUpdate)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke from OnDataRead and shows pbVal against maxVal. pbVal
    ''' is written by the background read callback, so this is the only place the bar is updated.
    ''' DoEvents lets the bar repaint between reads.
    ''' </summary>
    Public Sub UpdateProgressValue(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.pbProgress.Value = pbVal
        Me.Label2.Text = String.Format("{0}\{1}", pbVal, maxVal)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Marshalled from ResponseReceived once the response length is known. It must run before the
    ''' first UpdateProgressValue so the bar's range matches the file being downloaded.
    ''' </summary>
    Public Sub SetProgressMax(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.pbProgress.Maximum = maxVal
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Centers the form, reads the web-service address from the ini file, asks the service for the
    ''' base download URL, then starts the first download. If any step throws, the application exits
    ''' before StartUpdate is reached.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        realSize = Me.Size
        ResizeForm()
        If IO.File.Exists(GetCurrentDirectory() & "\EBI.ini") = False Then
            MsgBox("ini dosya bulunamadı!")
            Application.Exit()
        Else

            Try
                Dim reader As StreamReader = File.OpenText(GetCurrentDirectory() & "\EBI.ini")
                'read from the file
                While reader.Peek >= 0 'loop through the lines
                    Dim txt = reader.ReadLine()
                    ' Only lines starting with URL1 are used, and Mid(txt, 8) skips the seven
                    ' characters of "URL1 = ", the same layout AllDone writes. For example, "URL1
                    ' = abc" yields "abc". If several lines match, the last one wins.
                    If Mid(txt, 1, 4) = "URL1" Then
                        strWSUrl = Mid(txt, 8)
                    End If

                End While
                reader.Close()
                EWS = New SAP_B1_UPDATE.EWS.FENBEDOR_SapB1_WS_Service
                EWS.Url = strWSUrl
                ' The returned value is used as a prefix. StartUpdate appends the file name to it
                ' without inserting a separator.
                UpdateUrl = EWS.GetUpdateUrl
                Label1.Text = UpdateUrl

            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & "URL:" & strWSUrl)
                Application.Exit()
                Exit Sub
            End Try

            StartUpdate()
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' The one- and two-argument overloads fill in an empty caption and OK buttons, then fall
    ''' through to the three-argument version.
    ''' </summary>
    Private Function ShowMessageBox(ByVal msg As String) As DialogResult

        Return ShowMessageBox(msg, "", MessageBoxButtons.OK)

    End Function

    Private Function ShowMessageBox(ByVal msg As String, ByVal caption As String) As DialogResult

        Return ShowMessageBox(msg, caption, MessageBoxButtons.OK)

    End Function

    Private Function ShowMessageBox(ByVal msg As String, _
     ByVal caption As String, _
     ByVal buttons As MessageBoxButtons) As DialogResult

        Dim returnVal As DialogResult

        returnVal = MessageBox.Show(msg, caption, buttons, _
           MessageBoxIcon.None, MessageBoxDefaultButton.Button1)

        ' Re-applies the centered placement after the dialog closes, because the modal box can
        ' leave the window moved or restyled.
        ResizeForm()

        Return returnVal

    End Function

    ''' <summary>
    ''' Centers the window in the primary screen's working area, doubling both dimensions when
    ''' blnYeni is True. For example, with a working height of 294, Top 26 and realSize.Height 200,
    ''' posTop = (294 - 200) / 2 + 26 = 73.
    ''' </summary>
    Private Sub ResizeForm()
        Dim posLeft As Integer
        Dim posTop As Integer
        If blnYeni = True Then
            posLeft = CInt((Screen.PrimaryScreen.WorkingArea.Width - realSize.Width * 2) / 2)
            posTop = CInt((Screen.PrimaryScreen.WorkingArea.Height - realSize.Height * 2) / 2 + Screen.PrimaryScreen.WorkingArea.Top)
            ' Briefly capturing the mouse lets GetCapture return this window's native handle. The
            ' handle is then used to OR WS_CAPTION into the style and move and size the window.
            Me.Capture = True
            Dim hWnd As IntPtr = GetCapture()
            Me.Capture = False
            SetWindowLong(hWnd, GWL_STYLE, GetWindowLong(hWnd, GWL_STYLE) Or WS_CAPTION)
            MoveWindow(hWnd, posLeft, posTop, realSize.Width * 2, realSize.Height * 2, True)
        Else
            posLeft = CInt((Screen.PrimaryScreen.WorkingArea.Width - realSize.Width) / 2)
            posTop = CInt((Screen.PrimaryScreen.WorkingArea.Height - realSize.Height) / 2 + Screen.PrimaryScreen.WorkingArea.Top)
            Me.Capture = True
            Dim hWnd As IntPtr = GetCapture()
            Me.Capture = False
            SetWindowLong(hWnd, GWL_STYLE, GetWindowLong(hWnd, GWL_STYLE) Or WS_CAPTION)
            MoveWindow(hWnd, posLeft, posTop, realSize.Width, realSize.Height, True)

        End If
    End Sub

    Private Sub frmUpdate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ResizeForm()
    End Sub

    Private Function GetCurrentDirectory() As String
        ' The folder holding the running assembly's first module. The ini file, the downloads and
        ' the launched executable all resolve against it.
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetModules()(0).FullyQualifiedName)
    End Function

    ''' <summary>
    ''' Runs after each download completes. If either of the two library DLLs is missing, it sets
    ''' UpdateFileUrl to that DLL and starts another download, so the order is executable, then
    ''' Net.dll, then the base DLL. Once both exist, it refreshes the ini file, hides the form,
    ''' launches the executable and closes.
    ''' </summary>
    Private Sub AllDone(ByVal sender As Object, ByVal e As System.EventArgs)
        ' OK, we're done updating the file.
        Dim blnOpenNetNetEyok As Boolean
        Dim blnOpenNetEyok As Boolean

        ' Each download writes its file into this folder, so a successful download makes its check
        ' false on the next pass and ends the chain.
        blnOpenNetNetEyok = Not IO.File.Exists(GetCurrentDirectory() & "\OpenNETCF.Net.dll")
        blnOpenNetEyok = Not IO.File.Exists(GetCurrentDirectory() & "\OpenNETCF.dll")

        If blnOpenNetNetEyok = True Or blnOpenNetEyok = True Then
            If blnOpenNetNetEyok Then
                Label1.Text = "OpenNETCF.Net.dll"
                UpdateFileUrl = "OpenNETCF.Net.dll"
                StartUpdate()
                Exit Sub
            End If

            If blnOpenNetEyok Then
                Label1.Text = "OpenNETCF.dll"
                UpdateFileUrl = "OpenNETCF.dll"
                StartUpdate()
                Exit Sub
            End If

        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
        Dim strIniFileNew As String = ""
        Try

            ' The service returns a pipe-separated string whose fields 3 and 4 hold the two URLs.
            ' For "a|b|c|X|Y", the file is rewritten as "URL1 = X" and "URL2 = Y", but only when X
            ' differs from the current URL1. Any other lines in the file are lost.
            strIniFileNew = EWS.IniFileOku()
            If strWSUrl <> strIniFileNew.Split("|").GetValue(3) Then
                Dim sw As StreamWriter = IO.File.CreateText(strIniPath)
                sw.WriteLine("URL1 = " & strIniFileNew.Split("|").GetValue(3))
                sw.WriteLine("URL2 = " & strIniFileNew.Split("|").GetValue(4))
                sw.Close()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Me.Hide()

        Application.DoEvents()

        Start_SAP_B1()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Starts the executable through the shell. Failures are shown in a message box and not
    ''' rethrown, so callers continue and close the form.
    ''' </summary>
    Private Sub Start_SAP_B1()
        Try
            Dim proc As New Process()
            With proc.StartInfo
                .FileName = GetCurrentDirectory() & "\SAP_B1.exe"
                .UseShellExecute = True
                .Verb = "open"
            End With
            proc.Start()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub StartUpdate()
        Try
            ' Start the download
            m_req = CType(HttpWebRequest.Create(UpdateUrl & UpdateFileUrl), HttpWebRequest)
            m_req.BeginGetResponse(New AsyncCallback(AddressOf ResponseReceived), Nothing)

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' If the request fails, the existing executable is launched anyway and the form is closed
    ''' through Invoke, because this callback is not on the UI thread.
    ''' </summary>
    Public Sub ResponseReceived(ByVal res As IAsyncResult)
        Try
            Try
                m_resp = CType(m_req.EndGetResponse(res), HttpWebResponse)
            Catch ex As WebException
                MsgBox(ex.Message)
                Start_SAP_B1()
                Me.Invoke(New System.EventHandler(AddressOf Close))
                Exit Sub
            End Try

            ' size the read buffer (we use 1 more byte than needed so
            ' we can be sure that EndRead returns 0 only when EOF is reached.)
            ReDim dataBuffer(DataBlockSize)

            ' ContentLength becomes both the bar maximum and the total shown in Label2.
            maxVal = m_resp.ContentLength
            pbProgress.Invoke(New System.EventHandler(AddressOf SetProgressMax))
            ' FileMode.Create truncates any existing file, so the local copy is replaced as the
            ' bytes arrive.
            m_fs = New FileStream(GetCurrentDirectory() & "\" & UpdateFileUrl, FileMode.Create)
            ' Each read asks for DataBlockSize bytes, leaving the extra array slot from the ReDim
            ' unused.
            m_resp.GetResponseStream.BeginRead(dataBuffer, 0, DataBlockSize, AddressOf OnDataRead, Me)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Forms an asynchronous read loop: each completion writes its bytes, advances the counter, and
    ''' either posts the next read or finishes.
    ''' </summary>
    Public Sub OnDataRead(ByVal res As IAsyncResult)
        Try
            Dim nread As Integer = m_resp.GetResponseStream.EndRead(res)

            ' write what was read
            m_fs.Write(dataBuffer, 0, nread)

            ' Increment our progress value
            pbVal += nread

            ' Display updated progress value
            pbProgress.Invoke(New System.EventHandler(AddressOf UpdateProgressValue))

            ' A read of zero bytes marks the end of the stream.
            If nread > 0 Then
                ' more data to read, so continue to read...
                m_resp.GetResponseStream.BeginRead(dataBuffer, 0, DataBlockSize, AddressOf OnDataRead, Me)
            Else
                ' got EOF...destroy stuff we no longer need
                m_fs.Close()
                m_fs = Nothing
                m_resp.Close()

                ' Resetting pbVal lets the next download in the chain count from zero. maxVal is
                ' replaced by the next ResponseReceived.
                pbVal = 0
                pbProgress.Invoke(New System.EventHandler(AddressOf UpdateProgressValue))

                ' AllDone is marshalled to the UI thread because it touches controls and may start
                ' the next download.
                Me.Invoke(New System.EventHandler(AddressOf AllDone))
            End If

        Catch ex As Exception
            ' On error the streams are closed and AllDone is never invoked, so the chain stops
            ' with the form still open.
            If m_fs IsNot Nothing Then m_fs.Close()
            m_resp.Close()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Window-long indices and style bits for the native calls; ResizeForm uses GWL_STYLE and
    ''' WS_CAPTION.
    ''' </summary>
    Public Const GWL_STYLE As Integer = (-16)
    Public Const GWL_EXSTYLE As Integer = (-20)
    Public Const GWL_USERDATA As Integer = (-21)
    Public Const GWL_ID As Integer = (-12)
    Public Const WS_BORDER As Integer = &H800000
    Public Const WS_CAPTION As Integer = &HC00000

    ''' <summary>
    ''' Native entry points bound to coredll. GetCapture, MoveWindow, GetWindowLong and
    ''' SetWindowLong serve ResizeForm.
    ''' </summary>
    <DllImport("coredll", EntryPoint:="ShellExecuteEx")> _
    Public Shared Function ShellExecute(ByVal ex As SHELLEXECUTEEX) As Integer

    End Function

    <DllImport("coredll", EntryPoint:="LocalAlloc")> _
    Public Shared Function LocalAlloc(ByVal flags As Integer, ByVal size As Integer) As IntPtr
    End Function

    <DllImport("coredll", EntryPoint:="LocalFree")> _
    Public Shared Sub LocalFree(ByVal ptr As IntPtr)
    End Sub

    <DllImport("coredll", EntryPoint:="GetCapture")> _
    Public Shared Function GetCapture() As IntPtr
    End Function

    <DllImport("coredll", EntryPoint:="MoveWindow")> _
    Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Repaint As Boolean) As IntPtr
    End Function

    <DllImport("coredll", EntryPoint:="GetWindowLong")> _
    Public Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal nItem As Integer) As Integer
    End Function

    <DllImport("coredll", EntryPoint:="SetWindowLong")> _
    Public Shared Sub SetWindowLong(ByVal hWnd As IntPtr, ByVal nItem As Integer, ByVal nValue As Integer)
    End Sub

    ''' <summary>
    ''' Managed counterpart of the parameter block taken by ShellExecute above. Its pointer-typed
    ''' fields carry native addresses rather than managed strings.
    ''' </summary>
    Public Class SHELLEXECUTEEX
        Public cbSize As UInt32
        Public fMask As UInt32
        Public hwnd As IntPtr
        Public lpVerb As IntPtr
        Public lpFile As IntPtr
        Public lpParameters As IntPtr
        Public lpDirectory As IntPtr
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        Public lpClass As IntPtr
        Public hkeyClass As IntPtr
        Public dwHotKey As UInt32
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Class
End Class
