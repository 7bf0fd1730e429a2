''' <summary>
''' Checks how glowna starts: the demo state with no company set, the data path taken from
''' parametr.ini beside the exe, the Ini reader's matching rules, the text and date helpers, and a
''' log grid that keeps no selection.
''' </summary>
Public Class StartTests
    <Fact>
    Sub Start_demo()
        Using okno = Uruchom()
            Assert.Equal("Eksport towarów magazynowych - demo", okno.Text)
            Assert.Equal("Uruchomiono program", Wpis(okno))
            ' CzasZa passes if the label shows a time between now plus five minutes and ten
            ' seconds earlier, matching the 300000 ms timer.
            CzasZa(5, okno.Label1.Text)
            Assert.Equal(300000, okno.Timer1.Interval)
            Assert.Equal("", okno.sciezka)
        End Using
    End Sub

    <Fact>
    Sub Start_z_parametr_ini()
        Dim ini = Path.Combine(Application.StartupPath, "parametr.ini")
        File.WriteAllText(ini, "[Config]" & vbCrLf & "Sciezka_do_VAT = /dane/vat" & vbCrLf)
        Try
            ' Started from another working folder, as a shortcut or autostart may do.
            Directory.SetCurrentDirectory(Path.GetTempPath())
            Using okno As New glowna
                okno.Show()
                Application.DoEvents()
                ' The ini is read from the startup folder although the working folder is the temp
                ' folder, and a backslash is appended to the value.
                Assert.Equal("/dane/vat\", okno.sciezka)
            End Using
        Finally
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Sub Ini_reguly()
        Dim plik = Path.GetTempFileName()
        ' The key under [Inna] must be skipped, while ' [config] ' and 'KLUCZ = dobra ' still
        ' match once trimmed and compared without case.
        File.WriteAllText(plik, "[Inna]" & vbCrLf & "klucz=zla" & vbCrLf & " [config] " & vbCrLf & "KLUCZ = dobra " & vbCrLf)
        Assert.Equal("dobra", New Ini(plik).Read("Config", "Klucz", "x"))
        Assert.Equal("x", New Ini(plik).Read("Config", "brak", "x"))
        Assert.Equal("x", New Ini(plik & ".brak").Read("Config", "Klucz", "x"))
        File.Delete(plik)
    End Sub

    <Fact>
    Sub Pomocnicze_teksty()
        Using okno = Uruchom()
            Assert.Equal("O\'Neil C:\\dane", okno.format_utf("O'Neil C:\dane"))
            Assert.Equal("1234.50", okno.format_liczby("1" & Chr(160) & "234,50"))
            Assert.Equal("12,50", okno.kropka_na_przecinek("12.50"))
            Assert.Equal("12.50", okno.przecinek_na_kropka("12,50"))
            Assert.Equal("2017-12-31", okno.txt_to_date("31.12.2017"))
            Assert.Equal("12/31/2017", okno.txt_to_date2("31.12.2017"))
            Dim pole As New TextBox With {.Text = "31.13.2017"}
            okno.txtbox_date(pole, New KeyEventArgs(Keys.D3))
            ' With key D3 the text '31.13.2017' is expected to become '31.1'; after two digits a
            ' dot is added, and Back leaves the text alone.
            Assert.Equal("31.1", pole.Text)
            pole.Text = "12"
            okno.txtbox_date(pole, New KeyEventArgs(Keys.D2))
            Assert.Equal("12.", pole.Text)
            pole.Text = "12"
            okno.txtbox_date(pole, New KeyEventArgs(Keys.Back))
            Assert.Equal("12", pole.Text)
        End Using
    End Sub

    <Fact>
    Sub Log_bez_zaznaczenia()
        Using okno = Uruchom()
            okno.DataGridView1.Rows(0).Selected = True
            Assert.Empty(okno.DataGridView1.SelectedRows)
        End Using
    End Sub
End Class
