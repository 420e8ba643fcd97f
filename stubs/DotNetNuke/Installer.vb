' Stand-in for DotNetNuke's installer: reads module manifests (*.dnn) and, on an empty database,
' runs their SQL scripts and calls the business controller's UpgradeModule for each listed version.
Imports System.Text.RegularExpressions
Imports DotNetNuke.Entities.Modules
Imports MySqlConnector

Namespace DotNetNuke.Services.Installer
    Public Class Manifest
        Public Property Name As String
        Public Property Folder As String
        Public Property Version As String
        Public Property BusinessControllerClass As String = ""
        Public ReadOnly Property Controls As New Dictionary(Of String, ModuleControlInfo)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Scripts As New List(Of String)
        Public ReadOnly Property UpgradeVersions As New List(Of String)

        Public Shared Function ForFolder(ByVal folder As String) As Manifest
            Return All().FirstOrDefault(Function(m) String.Equals(m.Folder, folder, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Shared Function All() As List(Of Manifest)
            Dim root As String = Path.Combine(Common.Globals.ApplicationMapPath, "DesktopModules")
            Dim list As List(Of Manifest) = TryCast(HttpRuntime.Cache("manifests"), List(Of Manifest))
            If list IsNot Nothing Then Return list
            list = New List(Of Manifest)
            If Directory.Exists(root) Then
                For Each file As String In Directory.GetFiles(root, "*.dnn", SearchOption.AllDirectories)
                    list.Add(Parse(file))
                Next
            End If
            HttpRuntime.Cache("manifests") = list
            Return list
        End Function

        Private Shared Function Parse(ByVal file As String) As Manifest
            Dim pkg As XElement = XElement.Load(file).Descendants("package").First()
            Dim dm As XElement = pkg.Descendants("desktopModule").First()
            Dim m As New Manifest With {.Name = pkg.Attribute("name").Value, .Version = pkg.Attribute("version").Value, .Folder = CStr(dm.Element("foldername")), .BusinessControllerClass = If(CStr(dm.Element("businessControllerClass")), "")}
            For Each c As XElement In dm.Descendants("moduleControl")
                m.Controls(If(CStr(c.Element("controlKey")), "")) = New ModuleControlInfo With {.ControlKey = If(CStr(c.Element("controlKey")), ""), .ControlSrc = "~/" & CStr(c.Element("controlSrc")), .ControlTitle = If(CStr(c.Element("controlTitle")), ""), .SupportsPartialRendering = String.Equals(CStr(c.Element("supportsPartialRendering")), "true", StringComparison.OrdinalIgnoreCase)}
            Next
            Dim dir As String = Path.GetDirectoryName(file)
            For Each s As XElement In pkg.Descendants("script").Where(Function(x) CStr(x.Attribute("type")) = "Install").OrderBy(Function(x) CStr(x.Element("version")))
                m.Scripts.Add(Path.Combine(dir, CStr(s.Element("path")).Replace("\", "/"), CStr(s.Element("name"))))
            Next
            Dim versions As String = CStr(pkg.Descendants("upgradeVersionsList").FirstOrDefault())
            If versions <> "" Then m.UpgradeVersions.AddRange(versions.Split(","c).Select(Function(v) v.Trim()))
            Return m
        End Function
    End Class

    Public Class Installer
        Private Shared _done As Boolean
        Private Shared ReadOnly _lock As New Object

        ''' <summary>Installs each manifest's package once: SQL scripts with DNN tokens replaced, then UpgradeModule.</summary>
        Public Shared Sub EnsureInstalled()
            SyncLock _lock
                If _done Then Return
                Using cn As New MySqlConnection(Common.Utilities.Config.GetConnectionString())
                    cn.Open()
                    Run(cn, "CREATE TABLE IF NOT EXISTS HostPackages (Name VARCHAR(100) PRIMARY KEY, Version VARCHAR(20) NOT NULL)")
                    For Each m As Manifest In Manifest.All()
                        Dim check As New MySqlCommand("SELECT COUNT(*) FROM HostPackages WHERE Name = @name", cn)
                        check.Parameters.AddWithValue("@name", m.Name)
                        ' A package already in HostPackages is skipped whatever version its
                        ' manifest now gives, so no upgrade scripts run; the DotNetNuke installer
                        ' instead upgrades an installed package to a newer version by running the
                        ' scripts above the installed version.
                        If CInt(check.ExecuteScalar()) > 0 Then Continue For
                        For Each script As String In m.Scripts
                            Dim sql As String = File.ReadAllText(script).Replace("{databaseOwner}", Common.Utilities.Config.GetDataBaseOwner()).Replace("{objectQualifier}", Common.Utilities.Config.GetObjectQualifer())
                            For Each batch As String In Regex.Split(sql, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                                If batch.Trim() <> "" Then Run(cn, batch)
                            Next
                        Next
                        Dim upgradeable As IUpgradeable = Nothing
                        If m.BusinessControllerClass <> "" Then upgradeable = TryCast(Framework.Reflection.CreateObject(m.BusinessControllerClass), IUpgradeable)
                        If upgradeable IsNot Nothing Then
                            For Each v As String In m.UpgradeVersions
                                Log(m.Name & " UpgradeModule(" & v & "): " & upgradeable.UpgradeModule(v))
                            Next
                        End If
                        Dim add As New MySqlCommand("INSERT INTO HostPackages (Name, Version) VALUES (@name, @version)", cn)
                        add.Parameters.AddWithValue("@name", m.Name)
                        add.Parameters.AddWithValue("@version", m.Version)
                        add.ExecuteNonQuery()
                        Log(m.Name & " " & m.Version & " installed")
                    Next
                End Using
                _done = True
            End SyncLock
        End Sub

        Private Shared Sub Run(ByVal cn As MySqlConnection, ByVal sql As String)
            Using cmd As New MySqlCommand(sql, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Private Shared Sub Log(ByVal line As String)
            File.AppendAllText(Path.Combine(Common.Globals.ApplicationMapPath, "App_Data", "Install.log"), Date.Now.ToString("s") & " " & line & Environment.NewLine)
        End Sub
    End Class
End Namespace
