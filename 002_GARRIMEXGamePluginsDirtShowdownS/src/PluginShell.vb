Imports InSimDotNet
Imports InSimDotNet.Out
Imports GARRIMEX.GamePluginInterface.GamePluginInterface
Imports GARRIMEX.GamePluginInterface
Imports GARRIMEX.Conversions
Imports System.IO

''' <summary>
''' Tells the host how to find and start the game through Steam, points the game's motion output at
''' this machine before launch, and exposes the shared motion and telemetry objects with their
''' converters.
''' </summary>
<Plugin(PluginType.GameInfoPlugin)> _
Public Class PluginShell
    Implements IGameInfoPlugin

    ''' <summary>
    ''' Checks four Steam roots in this order and returns on the first match. A root counts only if
    ''' both its content file and the game's hardware settings file under My Documents exist.
    ''' </summary>
    Public Overridable Function AutoDetectedGameInfo() As AutoDetectedGameInfo Implements IGameInfoPlugin.AutoDetectedGameInfo
        'On the initial call, return a new instance of the class. If the user clicked the
        'auto-detect button, then this is the point just before attempting to detect the game's
        'executable location. Simply return an instance of the gameinfo class so that the host
        'application can light up the angle brackets button for entering the path.
        Dim objResult As New AutoDetectedGameInfo
        'From top to bottom, this is an ordered list of possible locations for the Steam apps.
        If (File.Exists("C:\Program Files\Steam\steamapps\dirt showdown content.ncf") And File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "My Games", "DiRT Showdown", "hardwaresettings", "hardware_settings_config.xml"))) Then
            ' The executable launched is Steam, but the one to wait on is the game, because Steam
            ' starts the game itself.
            objResult.ExeToLaunch = "Steam.exe"
            objResult.ExeToWaitOn = "showdown_avx.exe"
            objResult.LaunchExeFolder = "C:\Program Files\Steam"
            objResult.GameExeFolder = "C:\Program Files\Steam"
            ' -silent keeps Steam's window from opening, and -applaunch makes Steam start the app
            ' whose id follows it.
            objResult.Parameters = "-silent -applaunch 201700"
            objResult.Found = True
            Return objResult
        ElseIf (File.Exists("C:\Program Files (x86)\Steam\steamapps\dirt showdown content.ncf") And File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "My Games", "DiRT Showdown", "hardwaresettings", "hardware_settings_config.xml"))) Then
            objResult.ExeToLaunch = "Steam.exe"
            objResult.ExeToWaitOn = "showdown_avx.exe"
            objResult.LaunchExeFolder = "C:\Program Files (x86)\Steam"
            objResult.GameExeFolder = "C:\Program Files (x86)\Steam"
            objResult.Parameters = "-silent -applaunch 201700"
            objResult.Found = True
            Return objResult
        ElseIf (File.Exists("D:\Program Files\Steam\steamapps\dirt showdown content.ncf") And File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "My Games", "DiRT Showdown", "hardwaresettings", "hardware_settings_config.xml"))) Then
            objResult.ExeToLaunch = "Steam.exe"
            objResult.ExeToWaitOn = "showdown_avx.exe"
            objResult.LaunchExeFolder = "D:\Program Files\Steam"
            objResult.GameExeFolder = "D:\Program Files\Steam"
            objResult.Parameters = "-silent -applaunch 201700"
            objResult.Found = True
            Return objResult
        ElseIf (File.Exists("D:\Program Files (x86)\Steam\steamapps\dirt showdown content.ncf") And File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "My Games", "DiRT Showdown", "hardwaresettings", "hardware_settings_config.xml"))) Then
            objResult.ExeToLaunch = "Steam.exe"
            objResult.ExeToWaitOn = "showdown_avx.exe"
            objResult.LaunchExeFolder = "D:\Program Files (x86)\Steam"
            objResult.GameExeFolder = "D:\Program Files (x86)\Steam"
            objResult.Parameters = "-silent -applaunch 201700"
            objResult.Found = True
            Return objResult
        Else
            'Detection failed. Make sure that the files/folders in this area match
            'what you are trying to detect above. Place your default/preferred options
            'here.
            objResult.ExeToLaunch = "Steam.exe"
            objResult.ExeToWaitOn = "showdown_avx.exe"
            objResult.LaunchExeFolder = "C:\Program Files\Steam"
            objResult.GameExeFolder = "C:\Program Files\Steam"
            objResult.Parameters = "-silent -applaunch 201700"
            ' The fallback still fills in every path, so the host has a default to show the user,
            ' but Found stays False.
            objResult.Found = False
            Return objResult
        End If
    End Function

    Public Overridable ReadOnly Property Description() As String Implements IGameInfoPlugin.Description
        Get
            Return "Dirt Showdown (Steam) Game Plugin"
        End Get
    End Property

    Public Overridable ReadOnly Property GameName() As String Implements IGameInfoPlugin.GameName
        Get
            Return "Dirt Showdown (Steam)"
        End Get
    End Property

    Public Overridable ReadOnly Property CompatibilityKey() As String Implements IGameInfoPlugin.CompatibilityKey
        Get
            Return "DIRTShowdown"
        End Get
    End Property

    Public Overridable ReadOnly Property GUID() As System.Guid Implements IGameInfoPlugin.GUID
        Get
            Return New Guid("06CDE2DF-CB38-43BA-82D2-5FDC68FEC7F9")
        End Get
    End Property

    Public Overridable ReadOnly Property IsSteamGame() As Boolean Implements IGameInfoPlugin.IsSteamGame
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property PluginAuthor() As String Implements IGameInfoPlugin.PluginAuthor
        Get
            Return "GalmeDor"
        End Get
    End Property

    Public Overridable ReadOnly Property PluginVersion() As String Implements IGameInfoPlugin.PluginVersion
        Get
            Return "1.0"
        End Get
    End Property

    ''' <summary>
    ''' strGameRootPath must be the Steam folder, because Steam.exe is combined with it. If it is
    ''' Nothing, Path.Combine throws, the empty Catch swallows it, and the config step below still
    ''' runs.
    ''' </summary>
    Public Overridable Function PreLaunchTasks(Optional ByVal strGameRootPath As String = Nothing, Optional ByVal strXSimRootPath As String = Nothing) As PluginExecuteResult Implements IGameInfoPlugin.PreLaunchTasks
        'If you need to run any tasks prior to launching the game, place them in this function.
        'DON'T FORGET TO SET UP THE AUTODETECT IN THE AUTO-DETECTED-GAME-INFO CLASS AS WELL!
        '
        'One good action to try here might be launching the launcher if it is not already open, or perhaps
        'it's enough to see if the game is running, and potentially launch that. You
        'have the ability to write any tasks you want performed prior to launching the game.
        '
        'Return a PluginExecuteResult enumeration to the host.

        Dim objProcess As Diagnostics.Process
        Dim i As Integer

        Try
            'Start Steam if it is not already running.
            If Process.GetProcessesByName("Steam").Length = 0 Then
                objProcess = New Diagnostics.Process
                With objProcess.StartInfo
                    .UseShellExecute = False
                    .FileName = Path.Combine(strGameRootPath, "Steam.exe")
                    .WorkingDirectory = strGameRootPath
                    .Arguments = "-silent"
                    .CreateNoWindow = False
                    .WindowStyle = ProcessWindowStyle.Minimized
                End With
                objProcess.Start()
                'Wait up to ten seconds for the steam process to start
                i = 0
                ' Polls every 100 ms for up to 100 tries, about 10 s. The fixed 10 s pause below
                ' always follows, so the worst case is about 20 s.
                Do Until Diagnostics.Process.GetProcessesByName("Steam").Length > 0 Or i >= 100
                    Threading.Thread.Sleep(100)
                    i += 1
                Loop
                Threading.Thread.Sleep(10000)
            End If
        Catch ex As Exception

        End Try

        'Now make sure that this game is configured to transmit its motion data
        Try
            Dim strProtocolConfigPath As String
            ' This must stay the same path that AutoDetectedGameInfo checks.
            strProtocolConfigPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "My Games", "DiRT Showdown", "hardwaresettings", "hardware_settings_config.xml")
            Dim strIPAddress As String = "127.0.0.1"
            Dim strNewXMLData As String = "<motion enabled=" & Chr(34) & "true" & Chr(34) & " ip=" & Chr(34) & strIPAddress & Chr(34) & " port=" & Chr(34) & "10001" & Chr(34) & " delay=" & Chr(34) & "1" & Chr(34) & " extradata=" & Chr(34) & "1" & Chr(34) & "/>"
            ' If the settings file is missing, nothing is edited and the method returns before the
            ' replace.
            If Not File.Exists(strProtocolConfigPath) Then Return PluginExecuteResult.FileNotFoundFailure
            'Try to find the XML data in the right place and replace it.
            Utilities.FindFileLineAndReplace(strProtocolConfigPath, "<motion enabled", strNewXMLData)

            ' Returns NotExecuted even after the line was replaced. Any exception in this block is
            ' reported as FileNotFoundFailure.
            Return PluginExecuteResult.NotExecuted
        Catch ex As Exception
            Return PluginExecuteResult.FileNotFoundFailure
        End Try
    End Function

    Public Overridable ReadOnly Property WindowNames() As System.Collections.Generic.List(Of String) Implements IGameInfoPlugin.WindowNames
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property LargeImage() As System.Windows.Media.Imaging.BitmapImage Implements IGameInfoPlugin.LargeImage
        Get
            Dim graphImage As New System.Windows.Media.Imaging.BitmapImage
            Dim imageData As New IO.MemoryStream

            ' The JPEG resource is encoded into memory so WPF can decode it as a BitmapImage.
            My.Resources.dirt_showdown.Save(imageData, System.Drawing.Imaging.ImageFormat.Jpeg)
            ' Save leaves the position at the end of the stream, so without rewinding the decoder
            ' would read no data.
            imageData.Seek(0, IO.SeekOrigin.Begin)

            ' The stream is left open, because with the default cache option the image may still
            ' read from it after EndInit.
            graphImage.BeginInit()
            graphImage.StreamSource = imageData
            graphImage.EndInit()

            Return graphImage
        End Get
    End Property

    Public Overridable ReadOnly Property SmallImage() As System.Windows.Media.Imaging.BitmapImage Implements IGameInfoPlugin.SmallImage
        Get
            Dim graphImage As New System.Windows.Media.Imaging.BitmapImage
            Dim imageData As New IO.MemoryStream

            ' Same steps as LargeImage, but encoded as PNG.
            My.Resources.Dirt3_32.Save(imageData, System.Drawing.Imaging.ImageFormat.Png)
            imageData.Seek(0, IO.SeekOrigin.Begin)

            graphImage.BeginInit()
            graphImage.StreamSource = imageData
            graphImage.EndInit()

            Return graphImage
        End Get
    End Property

    Public ReadOnly Property SettingFiles() As System.Collections.Generic.List(Of GameSettingFile) Implements IGameInfoPlugin.SettingFiles
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Not part of the interface. It returns the same text as CompatibilityKey.
    ''' </summary>
    Public ReadOnly Property DefaultProfileFolder() As String
        Get
            Return "DIRTShowdown"
        End Get
    End Property

    Public ReadOnly Property MotionData() As GARRIMEX.Conversions.MotionData Implements IGameInfoPlugin.MotionData
        Get
            Return _MotionData
        End Get
    End Property

    Public ReadOnly Property TelemetryData() As GARRIMEX.Conversions.TelemetryData Implements IGameInfoPlugin.TelemetryData
        Get
            Return _TelemData
        End Get
    End Property

    Public ReadOnly Property TelemConv() As GARRIMEX.Conversions.TelemConverterBase Implements IGameInfoPlugin.TelemConv
        Get
            Return _TelemConv
        End Get
    End Property

    Public ReadOnly Property MotionConv() As GARRIMEX.Conversions.MotionConverterBase Implements IGameInfoPlugin.MotionConv
        Get
            Return _MotionConv
        End Get
    End Property

    Public Event EventStart As OnStart Implements IGameInfoPlugin.EventStart
    Public Event EventEnd As OnEnd Implements IGameInfoPlugin.EventEnd
    Public Event EventProcessing As OnProcessing Implements IGameInfoPlugin.EventProcessing
    Public Event EventExceptionOccurred As OnExceptionOccurred Implements IGameInfoPlugin.EventExceptionOccurred

    ''' <summary>
    ''' Shared, so every instance hands the host the same motion and telemetry objects. The
    ''' converters are created per instance.
    ''' </summary>
    Private Shared _MotionData As New PluginMotionData
    Private Shared _TelemData As New PluginTelemData
    Private _MotionConv As New Dirt3ExtraData_Motion_V1
    Private _TelemConv As New Dirt3Steam_Telem_V1

    Private m_Progress As GARRIMEX.GamePluginInterface.Utilities.Progress

    Private objTmp As New Dictionary(Of String, String)

    Public ReadOnly Property IsUDPForwardingEnabled() As Boolean Implements IGameInfoPlugin.IsUDPForwardingEnabled
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Sets the port on InternalServer, not on this instance, so the setting applies to every user
    ''' of that server.
    ''' </summary>
    Public Sub SetForwardingPort(ByVal PortNumber As Integer) Implements IGameInfoPlugin.SetForwardingPort
        InternalServer.UDPRelayPort = PortNumber
    End Sub

    ''' <summary>
    ''' When the entry assembly is not named Commander3, constructing this class ends the whole
    ''' process with exit code 0.
    ''' </summary>
    Public Sub New()
        'Prevent instantiation since this plugin is to be loaded by Commander3 only.
        If Reflection.Assembly.GetEntryAssembly().GetName().Name <> "Commander3" Then
            Environment.Exit(0)
        End If
    End Sub
End Class
