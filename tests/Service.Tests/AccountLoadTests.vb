' The programs read their configuration from one fixed folder, so the tests of this project
' run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AccountLoadTests
    ''' <summary>
    ''' The fixed folder the service reads; the test writes into it directly, so runs must not
    ''' overlap.
    ''' </summary>
    Private Shared ReadOnly ConfigDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "TaltaBex GmbH", "TALNOTIX.Service.NET")

    <Fact>
    Public Sub LoadUser_ReadsAccountFile_AndGivesMissingElementsTheirDefault()
        Dim file = Path.Combine(ConfigDir, "TALNOTIX_account.xml")
        ' Keeps any existing account file so the Finally block can put it back. Nothing means
        ' there was none and the test's file is deleted.
        Dim saved As String = If(IO.File.Exists(file), IO.File.ReadAllText(file), Nothing)
        Try
            Directory.CreateDirectory(ConfigDir)
            IO.File.WriteAllText(file, "<?xml version=""1.0""?><Account><account>4711</account><key>geheim</key>" &
                "<url_www>http://127.0.0.1:1/?</url_www><dir_talnotix>/tmp/daten</dir_talnotix><emulation>1</emulation>" &
                "<DeviceGroups>1</DeviceGroups></Account>")
            Dim user As New GallaFen.Account
            GallaFen.GlobalFunctions.puss_load_user(user)

            Assert.Equal("4711", user.account)
            Assert.Equal("http://127.0.0.1:1/?", user.url_www)
            Assert.Equal("1", user.DeviceGroups)
            Assert.Equal("1", user.emulation)
            ' Missing elements take their defaults.
            Assert.Equal("https://live.service.example/?", user.url_live)
            Assert.Equal("1", user.Filewatcher)
            Assert.Equal("0", user.Devicefilemove)
            ' The data folder gets its TALNOTIX subfolder.
            Assert.Equal(Path.Combine("/tmp/daten", "TALNOTIX"), user.dir_talnotix)
        Finally
            If saved Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, saved)
        End Try
    End Sub
End Class
