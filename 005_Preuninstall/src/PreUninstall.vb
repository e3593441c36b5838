' Runs before an uninstall with administrator rights and takes the application's footprint off the
' machine. Main first deletes firewall rules made for the listed executables and kills the helper
' processes and client instances. It then stops and removes the background service and stops the
' database server service, running its uninstall script. Both service steps go through
' stopService, which asks the service to stop and falls back to killing the service's process,
' found through WMI. Most failures are only logged through LCDebug.Print and the run goes on. The
' OS-version, JSON and byte helpers are not called from Main.
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports WindowsFirewallHelper
Imports WindowsFirewallHelper.FirewallRules


Module PreUninstall

    ''' <summary>
    ''' Marks the entry thread as single-threaded apartment, the threading model Windows Forms
    ''' expects for the message box shown when the administrator check fails.
    ''' </summary>
    <STAThread>
    Function Main(args() As String) As Integer
        Dim identity = Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal = New Security.Principal.WindowsPrincipal(identity)
        If Not principal.IsInRole(Security.Principal.WindowsBuiltInRole.Administrator) Then
            MessageBox.Show("Il programma deve essere avviato come amministratore.")
            End
        End If

        ' Nothing below assigns this value, so Main returns 0 whatever the later steps log.
        Dim ris As Integer = 0

        '*********************************************************************************
        '*************pulizia regole firewall**************************************
        '*********************************************************************************

        Dim l As String() = {"LibertyCommerce13.exe", "LC13Agent.exe", "LC13RestaurantServer.exe",
                                    "LC13Service.exe", "FB3\firebird.exe"}

        ' Rules are copied to an array first, so removing a rule inside the loop does not change
        ' the collection being enumerated.
        Dim allRules As Global.WindowsFirewallHelper.IFirewallRule() = FirewallManager.Instance.Rules.ToArray()
        For Each programma In l
            ' Only the file name survives GetFileNameWithoutExtension, so args(0) does not reach
            ' the prefix: "FB3\firebird.exe" gives "firebird[AUTO]".
            Dim prefix As String = Path.GetFileNameWithoutExtension(
                                    Path.Combine(args(0), programma)) & "[AUTO]"
            Try
                For Each rule In allRules
                    ' The prefix may appear anywhere in the rule name, and the match is
                    ' case-sensitive; rules with no name are skipped.
                    If rule.FriendlyName Is Nothing OrElse Not rule.FriendlyName.Contains(prefix) Then
                        Continue For
                    End If

                    FirewallManager.Instance.Rules.Remove(rule)

                Next
            Catch ex As Exception
                ' An exception abandons the remaining rules for this prefix only; the outer loop
                ' still goes on to the next executable with the same snapshot.
                LCDebug.Print("Exception removing firewall rules {0} {1}", ex.Message, ex.StackTrace)
            End Try
        Next


        '*********************************************************************************
        '*************terminazione processi**************************************
        '*********************************************************************************
        'terminazione LC13Agent
        Dim clientProc As New List(Of Process)
        ' Names are compared lowercased and without extension, as Process.ProcessName gives them.
        Dim processo1 As String() = {"lc13agent", "lc13restaurantserver"}
        LCDebug.Print("Verifica processi")
        Try
            ' An exception on one process, such as a denied Kill, is logged and the scan goes on.
            Dim proccessi As Process() = Process.GetProcesses
            For Each p As Process In proccessi
                Try
                    Dim nome As String = p.ProcessName.ToLower
                    If processo1.Contains(nome) And nome <> "libertycommerce13" Then
                        LCDebug.Print("Termino processo {0} pid = {1}", p.ProcessName, p.Id)
                        p.Kill()
                    End If
                    ' Every client instance found is remembered and killed.
                    If nome = "libertycommerce13" Then
                        clientProc.Add(p)
                    End If
                Catch ex As Exception
                    LCDebug.Print("Errore fase terminazione processi {0}", ex.Message)
                End Try
            Next
            'Lo uccido dopo perchè normalmente il client lancia 
            For Each c As Process In clientProc
                Try
                    c.Kill()
                Catch ex As Exception
                    LCDebug.Print("Errore fase terminazione processi {0}", ex.Message)
                End Try
            Next
        Catch ex As Exception
            ' Reached only when the process list itself cannot be read, since each Kill has its
            ' own Try.
            LCDebug.Print("Errore fase terminazione processi {0}", ex.Message)
        End Try

        stopLC13Service()

        stopFirebird()

        LCDebug.Print("Fine preuninstall")
        Return ris
    End Function


    ''' <summary>
    ''' Builds a readable OS description. For example, a Win32Windows platform with minor version 10
    ''' gives "Win98", then the service pack, the .NET runtime version and "32 bit" or "64 bit" are
    ''' appended. The Else branch for Win32Windows returns plain "Unknown" with none of these
    ''' suffixes.
    ''' </summary>
    Function leggiVersioneOS() As String
        Dim myVersion As String = ""
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                myVersion = "Win 3.1"
            Case PlatformID.Win32Windows
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        myVersion = "Win95"
                    Case 10
                        myVersion = "Win98"
                    Case 90
                        myVersion = "WinME"
                    Case Else
                        Return "Unknown"
                End Select
            Case PlatformID.Win32NT
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        myVersion = "NT 3.51"
                    Case 4
                        myVersion = "NT 4.0"
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                myVersion = "Win2000"
                            Case 1
                                myVersion = "WinXP"
                            Case 2
                                myVersion = "Win2003"
                        End Select
                    Case 6, 10
                        ' Reads the 64-bit registry view first. CStr of a missing value gives "",
                        ' so an absent ReleaseId triggers the retry in the 32-bit view.
                        Dim rk As Microsoft.Win32.RegistryKey =
                            Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                                                    Microsoft.Win32.RegistryView.Registry64)

                        Dim productName As String = CStr(rk.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion") _
                            .GetValue("ProductName"))
                        Dim version As String = CStr(rk.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion") _
                            .GetValue("ReleaseId"))
                        If version = "" Then
                            rk =
                            Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine,
                                                                    Microsoft.Win32.RegistryView.Registry32)

                            productName = CStr(rk.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion") _
                                .GetValue("ProductName"))
                            version = CStr(rk.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion") _
                                .GetValue("ReleaseId"))
                        End If

                        If productName <> "" Then
                            ' With a product name and release id present, the result is of the
                            ' form "<ProductName> Build <ReleaseId>".
                            myVersion = productName + If(version <> "", " Build " + version, "")
                        Else
                            ' Used only when neither registry view gives a product name; the minor
                            ' version then picks a fixed label.
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    myVersion = "Vista/Win2008Server"
                                Case 1
                                    myVersion = "Windows 7"
                                Case 2
                                    myVersion = "Windows 8"
                                Case 3
                                    myVersion = "Windows 8.1"
                            End Select
                        End If
                    Case Else
                        myVersion = "Unknown"
                End Select
            Case PlatformID.WinCE
                myVersion = "Win CE"
        End Select
        myVersion += " " + Environment.OSVersion.ServicePack
        myVersion += " / .NET " + Environment.Version.ToString
        myVersion += " / " + IIf(Environment.Is64BitOperatingSystem, "64 bit", "32 bit")
        Return myVersion

    End Function


    ''' <summary>
    ''' Stops the database server service and reads its command line through getServicePath. It
    ''' takes the executable path from that line and runs the uninstall.cmd found next to it.
    ''' Finally it kills any leftover server or trace processes.
    ''' </summary>
    Private Sub stopFirebird()


        LCDebug.Print("Stop firebird..")
        Try
            stopService("FirebirdServerLibertyCommerce")
            Dim firebirdEXE As String = getServicePath("FirebirdServerLibertyCommerce")
            If firebirdEXE <> "" Then
                ' Splits on spaces that are followed by an even number of quotes, so a space
                ' inside a quoted path does not split. For example, "\"C:\Program Files\X\s.exe\"
                ' -a" gives the quoted path first.
                Dim parts() As String = Regex.Split(firebirdEXE, " (?=(?:[^""]*""[^""]*"")*[^""]*$)")
                If parts.Length > 0 Then
                    Dim firebirdpath As String = parts(0).Replace("""", "")
                    If File.Exists(firebirdpath) Then
                        Dim unistall As String = Path.Combine(Path.GetDirectoryName(firebirdpath), "uninstall.cmd")
                        ' Makes the executable's folder the current directory, so the script
                        ' started by Shell begins there.
                        ChDir(Path.GetDirectoryName(firebirdpath))
                        If File.Exists(unistall) Then
                            LCDebug.Print("Eseguo {0}", unistall)
                            ' Wait is True, so the script must finish before the leftover-process
                            ' scan starts.
                            Shell(unistall, AppWinStyle.Hide, True)
                        End If
                    End If
                End If


            End If
        Catch ex As Exception
            LCDebug.Print("Errore stop firebird {0}", ex.Message)
        End Try

        LCDebug.Print("Verifica processi")
        Try
            Dim proccessi As Process() = Process.GetProcesses
            For Each p As Process In proccessi
                ' Each process has its own Try, so one that exits or refuses Kill does not stop the rest.
                Try
                    Dim nome As String = p.ProcessName.ToLower
                    If nome = "firebird" Or nome = "fbtracemgr" Then
                        LCDebug.Print("Termino processo {0} pid = {1}", p.ProcessName, p.Id)
                        p.Kill()
                    End If
                Catch ex As Exception
                    LCDebug.Print("Kill fallito: {0}", ex.Message)
                End Try
            Next
        Catch ex As Exception
        End Try
        LCDebug.Print("Stop firebird completato")
    End Sub

    ''' <summary>
    ''' Reads the service ImagePath through GetKeyValue and strips every quote from it. Only if the
    ''' remaining text names an existing file does it stop the service, kill any remaining process
    ''' and run the executable with " -u". An ImagePath that carries arguments after the path fails
    ''' the File.Exists check, and nothing is done.
    ''' </summary>
    Private Sub stopLC13Service()


        Dim key As String = "SYSTEM\CurrentControlSet\services\LC13Service"
        Dim valuename As String = "ImagePath"
        Dim serviceEXE As String = GetKeyValue(&H80000002, key, valuename)
        LCDebug.Print("Path servizio backup: {0}", serviceEXE)
        Dim serviceExecutable As String = serviceEXE.Replace("""", "")
        If serviceExecutable <> "" And File.Exists(serviceExecutable) Then 'se c'è il backupservice
            Try
                stopService("LC13Service")
            Catch ex As Exception
                LCDebug.Print("StopLC13Service: {0}", ex.Message)
            End Try

            LCDebug.Print("Verifica processi")
            Try
                ' This scan has no Try per process, so one failed Kill ends it and the outer Catch
                ' silently ignores the exception.
                Dim proccessi As Process() = Process.GetProcesses
                For Each p As Process In proccessi
                    If p.ProcessName.ToLower = "lc13service" Then
                        LCDebug.Print("Termino processo {0} pid = {1}", p.ProcessName, p.Id)
                        p.Kill()
                    End If
                Next
            Catch ex As Exception
            End Try

            LCDebug.Print("Rimuovo servizio: {0}", serviceEXE)
            ' Uses the original ImagePath, quotes kept, and waits for the command to exit.
            Shell(serviceEXE + " -u", AppWinStyle.Hide, True)
        End If

    End Sub

    Private Function GetHexByteString(data As Byte()) As String
        ' For example, bytes 0x0A and 0xFF give "0A FF"; an empty array gives "".
        Return String.Join(" ", data.Select(Function(b) b.ToString("X2")).ToArray())
    End Function

    ''' <summary>
    ''' Compares match against b starting at index base. The caller must keep base + match.Length
    ''' within b, or indexing throws. An empty match returns True.
    ''' </summary>
    Private Function checkMatch(b As Byte(), base As Integer, match As Byte()) As Boolean
        For i As Integer = 0 To match.Length - 1
            If b(base + i) <> match(i) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns Nothing instead of raising when the controller cannot be created.
    ''' </summary>
    Private Function getService(ByVal name As String) As ServiceProcess.ServiceController
        Try
            Return New ServiceProcess.ServiceController(name)
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Enumerates every Win32_Service instance through WMI and returns the PathName of the one
    ''' whose Name equals the fixed name in the comparison, or "" when none matches.
    ''' </summary>
    Private Function getServicePath(ByVal name As String) As String

        Dim searchProcedure As Management.ManagementClass = New Management.ManagementClass("Win32_Service")
        'Search in each operating system service.
        For Each queryObj As Management.ManagementObject In searchProcedure.GetInstances()
            If queryObj.GetPropertyValue("Name").ToString = "FirebirdServerLibertyCommerce" Then
                Return queryObj.GetPropertyValue("PathName").ToString
            End If
        Next

        Return ""
    End Function

    Friend Function JSONToDictionary(s As String) As Dictionary(Of String, String)
        Dim jss = New JavaScriptSerializer
        ' Sets the limit just above the input length, so long inputs are not rejected by the
        ' serializer's default maximum. A Nothing input throws here, outside the Try.
        jss.MaxJsonLength = s.Length + 100
        Try
            ' Malformed JSON is logged with the input text and yields Nothing.
            Return jss.Deserialize(Of Dictionary(Of String, String))(s)
        Catch ex As Exception
            LCDebug.Print("JSONToDictionary {0}: {1}", s, ex.Message)
            Return Nothing
        End Try

    End Function

    Friend Function DictionaryToJSON(obj As Dictionary(Of String, String)) As String
        Dim jss = New JavaScriptSerializer
        Return jss.Serialize(obj)
    End Function


    ''' <summary>
    ''' Returns True when the service does not exist or is already stopped. Otherwise it runs up to
    ''' 5 rounds, each making up to 10 Stop calls 300 ms apart and then waiting 1 s. After each
    ''' failed round it tries to kill the service process, and it returns False once all rounds
    ''' fail.
    ''' </summary>
    Function stopService(ByVal ServiceName As String) As Boolean
        Dim g As ServiceProcess.ServiceController()
        g = ServiceProcess.ServiceController.GetServices
        Dim s As ServiceProcess.ServiceController = g.FirstOrDefault(Function(sc) sc.ServiceName = ServiceName)
        If s Is Nothing Then
            Return True
        End If
        Dim i As Integer = 0

        Dim query As New Management.ManagementObject("Win32_service.Name='" & s.ServiceName & "'")
        ' WMI reports ProcessId as an unsigned 32-bit value, hence the CUInt before CInt; it is
        ' read before any stop attempt so it still names the running process.
        Dim pid = CInt(CUInt(query.GetPropertyValue("ProcessId")))

        If s.Status = ServiceProcess.ServiceControllerStatus.Stopped Then Return True

        LCDebug.Print("Stop service " + s.ServiceName)
        Do While i < 5
            Dim h As Integer = 0
            Try

                Do While s.Status <> ServiceProcess.ServiceControllerStatus.Stopped And h < 10
                    ' A Stop call that throws, for example when the service refuses it, ends this
                    ' round's inner loop at once and falls to the 1 s wait.
                    s.Stop()
                    h += 1
                    Threading.Thread.Sleep(300)
                    s.Refresh()
                Loop
            Catch ex As Exception
                LCDebug.Print("Cannot stop service, " + ex.Message)
            End Try

            Threading.Thread.Sleep(1000)
            s.Refresh()
            If s.Status = ServiceProcess.ServiceControllerStatus.Stopped Then Return True
            i += 1
            If pid > 0 Then

                Try
                    Dim p As Process = Process.GetProcessById(pid)
                    LCDebug.Print("Kill process id {0}", pid)
                    p.Kill()
                    ' Zeroing pid means a successful kill is not repeated in later rounds, while a
                    ' failed kill is retried each round with an extra 300 ms wait.
                    pid = 0
                Catch ex As Exception
                    LCDebug.Print("Kill process id {0} fallito: {1}", pid, ex.Message)
                End Try
                s.Refresh()
                If s.Status = ServiceProcess.ServiceControllerStatus.Stopped Then Return True
                Threading.Thread.Sleep(300)
            End If

        Loop
        LCDebug.Print("Cannot stop service")
        Return False
    End Function
End Module
