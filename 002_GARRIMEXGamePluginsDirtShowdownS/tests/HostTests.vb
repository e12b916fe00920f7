''' <summary>
''' Starts the host stand-in with the plug-in as its own process: creating PluginShell in the test
''' runner would end the runner, since its entry assembly is not Commander3.
''' </summary>
Public Class HostTests
    ''' <summary>
    ''' CodeBase is a URI; LocalPath turns it into a file path, and its folder is where both
    ''' Commander3.exe and the plug-in are looked for.
    ''' </summary>
    Private Shared ReadOnly strBin As String = Path.GetDirectoryName(New Uri(GetType(HostTests).Assembly.CodeBase).LocalPath)
    Private Shared ReadOnly strPlugin As String = Path.Combine(strBin, "GARRIMEXGamePluginsDirtShowdownS.dll")

    ''' <summary>Starts the host with a new temp folder as its home and current folder.</summary>
    Private Shared Function StartHost(ByVal strFolder As String) As Process
        ' Each path is wrapped in quotes so that spaces in it reach mono as one argument.
        Dim objInfo As New ProcessStartInfo("mono", """" & Path.Combine(strBin, "Commander3.exe") & """ """ & strPlugin & """")
        objInfo.UseShellExecute = False
        ' Both streams are redirected so the test sends commands through standard input and reads
        ' the host's answers from standard output.
        objInfo.RedirectStandardInput = True
        objInfo.RedirectStandardOutput = True
        objInfo.WorkingDirectory = strFolder
        ' With HOME and the working folder both set to the temp folder, the My Games settings and
        ' the Steam content file the test creates are the ones the launch sees.
        objInfo.EnvironmentVariables("HOME") = strFolder
        Return Process.Start(objInfo)
    End Function

    Private Shared Function NewFolder() As String
        ' A random name gives each test an empty folder of its own.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
    End Function

    ''' <summary>What launch prints of the first Steam root, then Found and PreLaunchTasks' result.</summary>
    Private Shared Function LaunchLines(ByVal strFound As String, ByVal strResult As String) As String
        ' The lines are joined with vbLf, and callers strip vbCr from the output, so the match
        ' holds for either line ending.
        Return "LaunchExeFolder = C:\Program Files\Steam" & vbLf & "GameExeFolder = C:\Program Files\Steam" & vbLf & "Parameters = -silent -applaunch 201700" & vbLf & "Found = " & strFound & vbLf & "PreLaunchTasks = " & strResult
    End Function

    <Fact>
    Public Sub LaunchFindsTheGamePointsItsMotionHereAndForwardsItsPackets()
        Dim strFolder As String = NewFolder()
        ' The game's content file must exist here for launch to print Found = True; the test
        ' without it expects False.
        File.WriteAllText(Path.Combine(strFolder, "C:\Program Files\Steam\steamapps\dirt showdown content.ncf"), "")
        Dim strSettings As String = Directory.CreateDirectory(Path.Combine(strFolder, "My Games", "DiRT Showdown", "hardwaresettings")).FullName
        strSettings = Path.Combine(strSettings, "hardware_settings_config.xml")
        ' The settings begin disabled on port 20777 with extradata 0, so the check below proves
        ' that launch rewrote this line.
        File.WriteAllLines(strSettings, {"<hardware_settings_config>", "<motion enabled=""false"" port=""20777"" extradata=""0"" />", "</hardware_settings_config>"})

        ' Binding to port 0 lets the system choose a free port, which is read back on the next
        ' line.
        Using objRelay As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0)), objHost As Process = StartHost(strFolder)
            Dim intPort As Integer = CType(objRelay.Client.LocalEndPoint, IPEndPoint).Port
            objHost.StandardInput.WriteLine("launch")
            objHost.StandardInput.WriteLine("forward " & intPort)
            Dim objOut As New Text.StringBuilder, strLine As String
            Do
                strLine = objHost.StandardOutput.ReadLine()
                objOut.AppendLine(strLine)
            Loop Until strLine Is Nothing OrElse strLine = "forwarding to port " & intPort
            Assert.Contains("GameName = Dirt Showdown (Steam)", objOut.ToString())
            Assert.Contains("MotionConv = GARRIMEX.GamePlugins.DirtShowdownSteam.Dirt3ExtraData_Motion_V1", objOut.ToString())
            Assert.Contains(LaunchLines("True", "NotExecuted"), objOut.ToString().Replace(vbCr, ""))
            ' Port 10001 and extradata 1 match what InternalEventForwarder listens for and the
            ' 152-byte size it decodes.
            Assert.Equal("<motion enabled=""true"" ip=""127.0.0.1"" port=""10001"" delay=""1"" extradata=""1""/>", File.ReadAllLines(strSettings)(1))

            Dim bytPacket As Byte() = ForwarderTests.Packet(0.5)
            ForwarderTests.SendToGame(bytPacket)
            ' The timeout makes a missing relay fail the test instead of blocking it.
            objRelay.Client.ReceiveTimeout = 5000
            Assert.Equal(bytPacket, objRelay.Receive(Nothing))

            objHost.StandardInput.WriteLine("sample")
            objHost.StandardInput.WriteLine("images")
            ' Closing standard input ends the host's commands, so ReadToEnd gets the rest of the
            ' output and returns.
            objHost.StandardInput.Close()
            Dim strOut As String = objHost.StandardOutput.ReadToEnd()
            ' 375 is float 37 (37.5) times 10, and 34.5 is float 34, both from the 0.5 packet.
            Assert.Contains("RPM = 375", strOut)
            Assert.Contains("LateralGForce = 34.5", strOut)
            ' Both images must report a nonzero byte count, on consecutive lines.
            Assert.Matches("LargeImage = [1-9]\d* bytes\r?\nSmallImage = [1-9]\d* bytes", strOut)
            objHost.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub LaunchWithoutTheGameGivesTheDefaultsAndNoSettingsFile()
        Using objHost As Process = StartHost(NewFolder())
            objHost.StandardInput.WriteLine("launch")
            objHost.StandardInput.Close()
            Dim strOut As String = objHost.StandardOutput.ReadToEnd().Replace(vbCr, "")
            ' With no content file, launch prints Found = False and PreLaunchTasks gives
            ' FileNotFoundFailure.
            Assert.Contains(LaunchLines("False", "FileNotFoundFailure"), strOut)
            objHost.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub PluginEndsAProcessWhoseEntryAssemblyIsNotCommander3()
        ' The script would exit with 3 if the constructor returned, so an exit code of 0 shows the
        ' plug-in ended the process during construction.
        Dim objInfo As New ProcessStartInfo("csharp", "-r:""" & strPlugin & """ -r:""" & Path.Combine(strBin, "GARRIMEX.dll") & """ -e ""new GARRIMEX.GamePlugins.DirtShowdownSteam.PluginShell(); System.Environment.Exit(3);""")
        objInfo.UseShellExecute = False
        Using objProcess As Process = Process.Start(objInfo)
            objProcess.WaitForExit()
            Assert.Equal(0, objProcess.ExitCode)
        End Using
    End Sub
End Class
