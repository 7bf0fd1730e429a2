''' <summary>
''' Checks glowna's export against dBase tables written by Przygotuj, started by the button or by
''' Timer1, by reading the CSV it leaves in the program folder and the text of the first log row.
''' The cases fix the CSV rules for each company, the row limit, the messages for missing tables and
''' columns, and that the CSV file is closed after a failure.
''' </summary>
Public Class EksportTests
    <Fact>
    Sub Eksport_na_klikniecie()
        ' The SZ-003 row has MAG 2 and is expected to be left out; in the third row 3.456 becomes
        ' 3.46, and each ';' is dropped from the index and the EAN, since ';' separates the CSV
        ' fields.
        Przygotuj(Pola, "1|KR-001|Krzeslo|12|149.9|139.5|5901234123457", "2|SZ-003|Szafa|1|1200|1150|5901234123471", "1|ST;002|Stol|3.456|899|850|59012;3412346")
        Using okno = Uruchom("belrerel")
            okno.Button2.PerformClick()
            Assert.Equal("indeks;ilosc;cena;ean;" & vbCrLf & "KR-001;12.00;149.90;5901234123457;" & vbCrLf & "ST002;3.46;899.00;590123412346;" & vbCrLf, Csv("belrerel"))
            Assert.Equal("Rozpoczynam eksport kartotek", Wpis(okno))
        End Using
    End Sub

    <Fact>
    Sub Eksport_reguly()
        Przygotuj(Pola.Replace("|KOD13 C 13", ""), "1|KR-001|Krzeslo|12|149.9|139.5")
        Using okno = Uruchom("agro")
            okno.Button2.PerformClick()
            ' For agro the price is CENA2 (139.50, not 149.90), and with no KOD13 column the ean
            ' field stays empty.
            Assert.Equal("indeks;ilosc;cena;ean;" & vbCrLf & "KR-001;12.00;139.50;;" & vbCrLf, Csv("agro"))
        End Using
        Przygotuj(Pola, Enumerable.Range(1, 12).Select(Function(i) "1|T" & i & "|Towar|1|1|1|").ToArray)
        Using okno = Uruchom("")
            okno.Button2.PerformClick()
            ' Twelve matching rows give 11 lines: the header and ten records.
            Assert.Equal(11, Csv("").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
            File.Delete(Path.Combine(Dane, "17", "03", "as.dbf"))
            okno.Button2.PerformClick()
            Assert.StartsWith("Brak pliku ", Wpis(okno))
            Assert.EndsWith("17\03\as.dbf", Wpis(okno))
            File.Delete(Path.Combine(Dane, "firma.dbf"))
            okno.Button2.PerformClick()
            Assert.Equal("Brak pliku firma.dbf", Wpis(okno))
        End Using
        ' A table without a column the export reads: the error is logged and the CSV is released.
        Przygotuj("MAG C 1|INDEKS C 15", "1|KR-001")
        Using okno = Uruchom("belrerel")
            okno.Button2.PerformClick()
            Assert.Equal("nazwa", Wpis(okno))
            ' FileShare.None makes this throw if the export still holds the CSV open.
            File.Open(Path.Combine(Application.StartupPath, "belrerel_eksport_2017.csv"), FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        End Using
    End Sub

    <Fact>
    Sub Eksport_z_zegara()
        Przygotuj(Pola, "1|KR-001|Krzeslo|12|149.9|139.5|5901234123457")
        Using okno = Uruchom("belrerel")
            okno.Timer1.Interval = 100
            Dim koniec = Now.AddSeconds(10)
            While Wpis(okno) <> "Rozpoczynam eksport kartotek" And Now < koniec
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal("Rozpoczynam eksport kartotek", Wpis(okno))
            Assert.True(File.Exists(Path.Combine(Application.StartupPath, "belrerel_eksport_2017.csv")))
        End Using
    End Sub
End Class
