' Lays what the installers of Windows, IIS, SQL Server, the MELTAZO SDK and the portal would have
' left on a machine, for GalriTra to run on the stand-ins: the folders and placeholder files, the
' registry (MONO_REGISTRY_PATH), the metabase file and the portal database on the SQL stand-in.
' Usage: mono Seed.exe <run folder> <portal folder> <SQL stand-in port>
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports Microsoft.Win32

Public Module Seed
    Public Const MeltazoClsid As String = "CLSID\{9AB5B80A-EC0E-4789-9467-780AF8F12802}\InprocServer32"
    Public Const PortalKey As String = "SOFTWARE\MELTAZO Consulting\ReportPortal"

    Sub Main(ByVal args As String())
        LayFolders(args(0), args(1))
        SeedRegistry(args(0), args(1), "Data Source=127.0.0.1," & args(2) & ";User ID=sa;Password=portal;Initial Catalog=ReportPortal")
        SeedMetabase(args(0), args(1))
        SeedDatabase("Data Source=127.0.0.1," & args(2) & ";User ID=sa;Password=portal", Path.Combine(args(1), "Tables.sql"))
        Console.WriteLine("Seeded " & args(0))
    End Sub

    Private Sub Placeholder(ByVal sFile As String)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, "placeholder for " & sFile)
    End Sub

    ''' <summary>
    ''' The MELTAZO SDK, an installed isapi folder, the web root, the portal's own files and the
    ''' bundled isapi zips beside GalriTra.exe.
    ''' </summary>
    Public Sub LayFolders(ByVal sRun As String, ByVal sPortal As String)
        Placeholder(Path.Combine(sRun, "meltazo/msxaserv.dll"))
        Placeholder(Path.Combine(sRun, "meltazo/Isapi/msxisapi.dll"))
        Dim oSources = <DataSources>
                           <%= From s In {"Local", "Sales"} Select
                               <DataSource><DataSourceName><%= s %></DataSourceName><DataSourceDescription><%= s & " cubes" %></DataSourceDescription>
                                   <URL>http://localhost/meltazo/msxisapi.dll</URL><DataSourceInfo>Provider=MSOLAP.2;Data Source=<%= s %></DataSourceInfo></DataSource> %>
                       </DataSources>
        Directory.CreateDirectory(Path.Combine(sRun, "meltazo/Config"))
        oSources.Save(Path.Combine(sRun, "meltazo/Config/datasources.xml"))
        Placeholder(Path.Combine(sRun, "mssql/olap/bin/isapi/msmdpump.dll"))
        Directory.CreateDirectory(Path.Combine(sRun, "wwwroot"))
        For Each sFile As String In {"SvrWorld.ico", "Web.config", "meltazo.udl", "images/custom/logo.gif", "bin/RpScheduler.exe", "msolap/msolap.asp"}
            Placeholder(Path.Combine(sPortal, sFile))
        Next
        ' A pump folder that an earlier setup left in the web root, for the meltazo2014 connection.
        Placeholder(Path.Combine(sRun, "wwwroot/meltazo2014/msmdpump.dll"))
        File.WriteAllText(Path.Combine(sRun, "wwwroot/meltazo2014/msmdpump.ini"), "<ConfigurationSettings><ServerName>OLAP01</ServerName></ConfigurationSettings>")
        For Each sZip As String In {"isapi.dll", "isapi64.dll"}
            Dim sPump As String = Path.Combine(sRun, "pump/" & sZip)
            Placeholder(Path.Combine(sPump, "msmdpump.dll"))
            File.Delete(Path.Combine(sPortal, sZip))
            ZipFile.CreateFromDirectory(sPump, Path.Combine(sPortal, sZip))
        Next
    End Sub

    Public Sub SeedRegistry(ByVal sRun As String, ByVal sPortal As String, ByVal sConnect As String)
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(PortalKey)
            oKey.SetValue("DBConnectionString", sConnect)
            oKey.SetValue("Database", "ReportPortal")
            oKey.SetValue("VirtualDir", "ReportPortal")
            oKey.SetValue("BuildNumber", "100")
            oKey.SetValue("VersionNumber", "1.0")
            oKey.SetValue("OrderNumber", New GalriTra.Encoder().Encrypt("RP-1001"))
        End Using
        ' The portal's scheduling service, installed from the portal folder.
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\RpScheduler")
            oKey.SetValue("ImagePath", Path.Combine(sPortal, "bin/RpScheduler.exe"))
            oKey.SetValue("Status", "Running")
        End Using
        Using oKey As RegistryKey = Registry.ClassesRoot.CreateSubKey(MeltazoClsid)
            oKey.SetValue("", Path.Combine(sRun, "meltazo/msxaserv.dll"))
        End Using
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\InetStp")
            oKey.SetValue("PathWWWRoot", Path.Combine(sRun, "wwwroot"))
        End Using
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\ASP.NET\4.0.30319.0")
            oKey.SetValue("Path", Path.GetDirectoryName(GetType(Seed).Assembly.Location))
        End Using
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Microsoft SQL Server\MSSQL.2\Setup")
            oKey.SetValue("SQLBinRoot", Path.Combine(sRun, "mssql/olap/bin"))
        End Using
    End Sub

    ''' <summary>
    ''' The default web site on the web root, the portal's virtual directory, msolap and a MELTAZO
    ''' directory for Windows accounts.
    ''' </summary>
    Public Sub SeedMetabase(ByVal sRun As String, ByVal sPortal As String)
        Dim oVDir = Function(sName As String, sPath As String) <Key Name=<%= sName %> Class="IIsWebVirtualDir"><Property Name="Path"><Value><%= sPath %></Value></Property></Key>
        Dim oRoot = oVDir("Root", Path.Combine(sRun, "wwwroot"))
        Dim oPump = oVDir("meltazo2014", Path.Combine(sRun, "wwwroot/meltazo2014"))
        oPump.Add(<Property Name="AuthFlags"><Value>4</Value></Property>)
        oRoot.Add(oVDir("ReportPortal", sPortal), oVDir("msolap", Path.Combine(sPortal, "msolap")), oPump)
        Dim oMetabase = <Metabase>
                            <Key Name="W3SVC" Class="IIsWebService">
                                <Key Name="1" Class="IIsWebServer"><Property Name="ServerComment"><Value>Default Web Site</Value></Property><%= oRoot %></Key>
                                <Key Name="AppPools" Class="IIsApplicationPools"><Key Name="DefaultAppPool" Class="IIsApplicationPool"/></Key>
                            </Key>
                        </Metabase>
        oMetabase.Save(Environment.GetEnvironmentVariable("METABASE_PATH"))
    End Sub

    ''' <summary>
    ''' Creates the portal database from Tables.sql (batches split on "--") with two MELTAZO
    ''' connections, the admin account and the build number.
    ''' </summary>
    Public Sub SeedDatabase(ByVal sServer As String, ByVal sTables As String)
        Dim oEncoder As New GalriTra.Encoder
        Using oConn As New SqlConnection(sServer)
            oConn.Open()
            Call New SqlCommand("CREATE DATABASE [ReportPortal]", oConn).ExecuteNonQuery()
            oConn.ChangeDatabase("ReportPortal")
            For Each sBatch As String In File.ReadAllText(sTables).Split({"--"}, StringSplitOptions.RemoveEmptyEntries)
                Call New SqlCommand(sBatch, oConn).ExecuteNonQuery()
            Next
            Dim aRows As String()() = {
                New String() {"INSERT INTO [Connection] (ConnectionName, ConnectionString, ConnectionType) VALUES (@p0, @p1, 2)", "meltazo2014", oEncoder.Encrypt("meltazo2014/msmdpump.dll")},
                New String() {"INSERT INTO [Connection] (ConnectionName, ConnectionString, ConnectionType) VALUES (@p0, @p1, 2)", "MELTAZO2000", oEncoder.Encrypt("MELTAZO2000/msxisapi.dll")},
                New String() {"INSERT INTO AppUser (UserName, NtUserId, NtPassword) VALUES (@p0, @p1, @p2)", "admin", "PORTAL\reporter", oEncoder.Encrypt("report$1")},
                New String() {"INSERT INTO AppSettings (Param, ParamValue) VALUES (@p0, @p1)", "BuildNumber", "100"}}
            For Each aRow As String() In aRows
                Dim oCmd As New SqlCommand(aRow(0), oConn)
                For i As Integer = 1 To aRow.Length - 1
                    oCmd.Parameters.AddWithValue("@p" & (i - 1), aRow(i))
                Next
                oCmd.ExecuteNonQuery()
            Next
        End Using
    End Sub
End Module
