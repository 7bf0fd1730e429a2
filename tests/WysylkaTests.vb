''' <summary>
''' Exports through glowna under different exe names and checks where the CSV lands on the FTP
''' server, read back as a local folder, and how the program schedules its next run after a send or
''' a failure.
''' </summary>
Public Class WysylkaTests
    ''' <summary>
    ''' FTP_ROOT names the local folder behind the server; without it /tmp/ftp is used.
    ''' </summary>
    Private ReadOnly Ftp As String = If(Environment.GetEnvironmentVariable("FTP_ROOT"), "/tmp/ftp")

    ' Exports for firma under the exe name exe and checks that the CSV reached the server's folder.
    Function Wyslij(firma As String, exe As String, folder As String) As glowna
        Przygotuj(Pola, "1|KR-001|Krzeslo|12|149.9|139.5|5901234123457")
        Dim cel = Path.Combine(Ftp, folder, firma & "_eksport_2017.csv")
        File.Delete(cel)
        Dim okno = Uruchom(firma, exe)
        okno.Button2.PerformClick()
        Assert.Equal(File.ReadAllBytes(Path.Combine(Application.StartupPath, firma & "_eksport_2017.csv")), File.ReadAllBytes(cel))
        Return okno
    End Function

    <Fact>
    Sub Wysylka_na_serwer()
        Using okno = Wyslij("belrerel", "belrerel_hurt", "shop-one/hurt/import")
            Assert.Equal("Wysłano na serwer", Wpis(okno))
            Assert.Equal(900000, okno.Timer1.Interval)
            CzasZa(15, okno.Label1.Text)
        End Using
    End Sub

    <Fact>
    Sub Wysylka_galezie()
        Wyslij("belrerel", "belrerel_mabelek", "shop-one/8/import").Dispose()
        Wyslij("agro", "agro", "shop-two/public_html/import").Dispose()
        Dim folder = Path.Combine(Ftp, "shop-one", "import")
        ' With the target folder removed, the upload must fail with reply 550, move the next run
        ' to five minutes and show nastepna_wysylka_po_bledzie; Finally puts the folder back for
        ' later tests.
        Directory.Delete(folder, True)
        Try
            Using okno = Uruchom("belrerel", "belrerel")
                okno.Button2.PerformClick()
                Assert.Contains("550", Wpis(okno))
                Assert.Equal(okno.nastepna_wysylka_po_bledzie, okno.Label1.Text)
                CzasZa(5, okno.Label1.Text)
                Assert.Equal(300000, okno.Timer1.Interval)
            End Using
        Finally
            Directory.CreateDirectory(folder)
        End Try
    End Sub
End Class
