' Runs a timed export of warehouse stock from dBase files to a semicolon CSV and uploads it by
' FTP, logging each step as a new top row of DataGridView1. On Shown the form reads the data
' folder from parametr.ini, picks the firm and timing from the executable name, and starts Timer1.
' Each Timer1 tick or Button2 click calls eksport_magazynu, which reads the current period from
' firma.dbf, writes the CSV and calls FtpUploadFile. FtpUploadFile sets the next Timer1 interval:
' the short retry time after a failure and the normal time after a success. The remaining
' functions are string and date helpers used on text.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Data.Sql
Imports System.Security
Imports System.Data.OleDb
Imports System.IO
Imports System.Net

Public Class glowna
    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)
    ''' <summary>
    ''' Settings file that supplies Sciezka_do_VAT, the folder that holds firma.dbf and the period
    ''' subfolders.
    ''' </summary>
    Public param As New Ini(Application.StartupPath & "\parametr.ini")
    Public config As New Ini(Application.StartupPath & "\config.ini")
    ''' <summary>
    ''' Two-character year and month taken from the bmr field of firma.dbf by eksport_magazynu; they
    ''' name the subfolder such as rok\miesiac\as.dbf.
    ''' </summary>
    Public rok As String
    Public miesiac As String
    ''' <summary>
    ''' Each colour is "RRR;GGG;BBB" with every part padded to three characters, so Mid at positions
    ''' 1, 5 and 9 extracts the three components.
    ''' </summary>
    Public kolor1 As String
    Public kolor2 As String
    Public kolor3 As String
    Public kolor4 As String
    Public kolor5 As String
    Public kolor6 As String
    Public kolor7 As String
    Public kolor8 As String
    ''' <summary>
    ''' Set from the executable name; empty means demo mode, which limits the export to ten rows and
    ''' changes the window title.
    ''' </summary>
    Public firma_nazwa As String
    ''' <summary>
    ''' Time text precomputed before each export attempt and shown in Label1 only when an upload
    ''' fails.
    ''' </summary>
    Public nastepna_wysylka_po_bledzie As String = ""
    ''' <summary>
    ''' Minutes between exports after a successful upload; czas_wysylki_po_bledzie is the retry
    ''' delay, also used for the first run. Both are lowered to 8 and 4 for agro.
    ''' </summary>
    Public czas_wysylki_normalny As Short = 15
    Public czas_wysylki_po_bledzie As Short = 5
    ''' <summary>
    ''' Empty, or the configured folder with a trailing backslash, so file names can be appended
    ''' directly.
    ''' </summary>
    Public sciezka As String = ""
    Public nazwa_exe As String = ""
    Private Sub glowna_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub glowna_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        kolor1 = "216;228;248"
        kolor2 = " 30;144;255"
        kolor3 = "206;228;255"
        kolor4 = " 51;153;255"
        kolor5 = "216;228;248"
        kolor6 = "216;228;248"
        kolor7 = "216;228;248"
        kolor8 = "216;228;248"
        If IO.File.Exists(Application.StartupPath & "\parametr.ini") = True Then
            sciezka = param.Read("Config", "Sciezka_do_VAT", "")
            ' With no configured folder sciezka stays empty and every data path resolves relative
            ' to the current directory.
            If Len(sciezka) > 0 Then sciezka = sciezka & "\"
        End If
        ' The lower-cased executable name chooses the firm: a name containing both "belrerel" and
        ' "agro" ends up as agro, because that check runs second.
        nazwa_exe = Path.GetFileNameWithoutExtension(Application.ExecutablePath).ToLower
        If nazwa_exe.Contains("belrerel") Then
            firma_nazwa = "belrerel"
        End If
        If nazwa_exe.Contains("agro") Then
            firma_nazwa = "agro"
            czas_wysylki_normalny = 8
            czas_wysylki_po_bledzie = 4
        End If
        If firma_nazwa = "" Then
            Me.Text = "Eksport towarów magazynowych - demo"
        Else
            ' ToTitleCase turns "agro" into "Agro" for the title bar.
            Me.Text = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(firma_nazwa) & " - eksport towarów magazynowych"
        End If
        ' For kolor1 "216;228;248" the three Mid slices give 216, 228 and 248, which are converted
        ' implicitly from strings to integers.
        Me.BackColor = Color.FromArgb(Mid(kolor1, 1, 3), Mid(kolor1, 5, 3), Mid(kolor1, 9, 3))
        Me.WindowState = FormWindowState.Minimized


        DataGridView1.Rows.Insert(0)
        DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
        DataGridView1.Rows(0).Cells(1).Value = "Uruchomiono program"
        ' The first export runs after the retry delay, not the normal one: 5 minutes by default,
        ' so the interval is 1000 * 60 * 5 = 300000 ms.
        Label1.Text = Format(DateTime.Now.AddMinutes(czas_wysylki_po_bledzie), "HH:mm:ss")
        Timer1.Interval = 1000 * (60 * czas_wysylki_po_bledzie)
        Timer1.Start()

    End Sub


    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        eksport_magazynu()

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The interval is reset to the retry delay before exporting; only a successful
        ' FtpUploadFile lengthens it again to the normal delay.
        Timer1.Interval = 1000 * (60 * czas_wysylki_po_bledzie)
        nastepna_wysylka_po_bledzie = Format(DateTime.Now.AddMinutes(czas_wysylki_po_bledzie), "HH:mm:ss")
        eksport_magazynu()


    End Sub

    ''' <summary>
    ''' Stops a running BackgroundWorker1 and re-enables Button2.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
        End If
        Button2.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Every tick assumes failure first; FtpUploadFile raises the interval to
        ' czas_wysylki_normalny when the upload succeeds. If no CSV is uploaded, the retry
        ' interval stays.
        Timer1.Interval = 1000 * (60 * czas_wysylki_po_bledzie)
        nastepna_wysylka_po_bledzie = Format(DateTime.Now.AddMinutes(czas_wysylki_po_bledzie), "HH:mm:ss")
        eksport_magazynu()
    End Sub


    ''' <summary>
    ''' Returns nothing. The Jet dBase IV provider treats the folder in Data Source as the database
    ''' and each .dbf file in it as a table. Every failure inside the Try is logged to the grid
    ''' instead of being thrown, and the Finally block closes the connection on every path,
    ''' including Exit Function.
    ''' </summary>
    Public Function eksport_magazynu()
        Dim txt As String
        If IO.File.Exists(sciezka & "firma.dbf") Then
            txt = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sciezka & ";Extended Properties=dBase IV"
            Dim Con As OleDbConnection = New OleDbConnection(txt)
            Try
                Con.Open()
                Dim Com As OleDbCommand = New OleDbCommand("select * from `firma` ;", Con)
                Dim DR As OleDbDataReader = Com.ExecuteReader
                Dim bmr As String = ""
                ' Only the first row of firma is read. bmr holds month then year, so a value like
                ' "03.17" gives miesiac "03" and rok "17".
                If DR.Read() Then bmr = Convert.ToString(DR.GetValue(DR.GetOrdinal("bmr")))
                DR.Close()
                ' When bmr is empty, rok and miesiac keep the values from the previous call.
                If Len(bmr) > 0 Then
                    miesiac = Mid(bmr, 1, 2)
                    rok = Mid(bmr, 4, 2)
                    ' Padding applies only when bmr is a single character, since Mid(bmr, 1, 2)
                    ' otherwise already returns two characters.
                    If Len(miesiac) = 1 Then
                        miesiac = "0" & miesiac
                    End If
                End If
                If IO.File.Exists(sciezka & rok & "\" & miesiac & "\as.dbf") Then
                    DataGridView1.Rows.Insert(0)
                    DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
                    DataGridView1.Rows(0).Cells(1).Value = "Rozpoczynam eksport kartotek"
                Else
                    DataGridView1.Rows.Insert(0)
                    DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
                    DataGridView1.Rows(0).Cells(1).Value = "Brak pliku " & Application.StartupPath & "\" & rok & "\" & miesiac & "\as.dbf"
                    Con.Close()
                    Exit Function
                End If
                If IO.File.Exists(Application.StartupPath & "\belrerel_eksport_2017.csv") Then
                    IO.File.Delete(Application.StartupPath & "\belrerel_eksport_2017.csv")
                End If
                ' The output name is built from firma_nazwa, so belrerel writes
                ' belrerel_eksport_2017.csv and agro writes agro_eksport_2017.csv; FileMode.Create
                ' truncates an existing file.
                Dim stream As FileStream = New IO.FileStream(Application.StartupPath & "\" & firma_nazwa & "_eksport_2017.csv", FileMode.Create, FileAccess.Write)
                ' Encoding.Default writes in the system ANSI code page.
                Using plik_csv As StreamWriter = New StreamWriter(stream, Encoding.Default)
                    plik_csv.Write("indeks;ilosc;cena;ean;" & vbCrLf)

                    ' The FROM clause gives a file path without extension, which the dBase
                    ' provider resolves to as.dbf in the period folder; demo mode adds "top 10".
                    Dim Com1 As OleDbCommand = New OleDbCommand("select " & IIf(firma_nazwa = "", " top 10 ", "") & " * from " & Me.sciezka & Me.rok & "\" & Me.miesiac & "\as where mag='1';", Con)

                    Dim DR1 As OleDbDataReader = Com1.ExecuteReader
                    Dim mag As String
                    Dim indeks As String
                    Dim nazwa As String
                    Dim ilosc As String
                    Dim cena As String
                    Dim cena2 As String
                    Dim ean As String
                    While DR1.Read
                        mag = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("mag")))
                        indeks = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("indeks")))
                        nazwa = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("nazwa")))
                        ilosc = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("ilosc")))
                        cena = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("cena")))
                        cena2 = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("cena2")))
                        ean = ""
                        ' kod13 is optional: GetOrdinal throws when the column is missing, and the
                        ' empty catch leaves ean as "".
                        Try
                            ean = Convert.ToString(DR1.GetValue(DR1.GetOrdinal("kod13")))
                        Catch ex As Exception
                        End Try

                        ' Format "0.00" uses the current culture's decimal separator, so under a
                        ' comma culture "12,5" becomes "12,50" and then "12.50" in the row written
                        ' below.
                        If IsNumeric(ilosc) = True Then
                            ilosc = Format(Convert.ToDouble(ilosc), "0.00")
                        End If
                        If IsNumeric(cena) = True Then
                            cena = Format(Convert.ToDouble(cena), "0.00")
                        End If
                        If IsNumeric(cena2) = True Then
                            cena2 = Format(Convert.ToDouble(cena2), "0.00")
                        End If
                        ' agro exports the cena2 price in the cena column.
                        If firma_nazwa = "agro" Then
                            cena = cena2
                        End If
                        ' Semicolons are stripped from indeks and ean so they cannot split a row;
                        ' each row ends with a trailing semicolon, like the header.
                        plik_csv.Write(indeks.Replace(";", "") & ";" & ilosc.Replace(",", ".") & ";" & cena.Replace(",", ".") & ";" & ean.Replace(";", "") & ";" & vbCrLf)
                    End While
                    plik_csv.Close()
                    DR1.Close()
                End Using
                Con.Close()
                ' Only belrerel executables upload this file; a name containing "mabelek" or
                ' "hurt" selects a different import folder on the server, and "mabelek" is checked
                ' first.
                If IO.File.Exists(Application.StartupPath & "\belrerel_eksport_2017.csv") Then
                    If nazwa_exe.Contains("belrerel") Then
                        If nazwa_exe.Contains("mabelek") Then
                            FtpUploadFile(Application.StartupPath & "\belrerel_eksport_2017.csv", "ftp://ftp.shop-one.example/8/import/belrerel_eksport_2017.csv", "shop_one_user", "<FTP_PASSWORD>")
                        Else
                            If nazwa_exe.Contains("hurt") Then
                                FtpUploadFile(Application.StartupPath & "\belrerel_eksport_2017.csv", "ftp://ftp.shop-one.example/hurt/import/belrerel_eksport_2017.csv", "shop_one_user", "<FTP_PASSWORD>")
                            Else
                                FtpUploadFile(Application.StartupPath & "\belrerel_eksport_2017.csv", "ftp://ftp.shop-one.example/import/belrerel_eksport_2017.csv", "shop_one_user", "<FTP_PASSWORD>")
                            End If
                        End If
                    End If
                End If

                ' The agro file is uploaded whenever it exists, whatever the executable name.
                If IO.File.Exists(Application.StartupPath & "\agro_eksport_2017.csv") Then
                    FtpUploadFile(Application.StartupPath & "\agro_eksport_2017.csv", "ftp://ftp.shop-two.example/public_html/import/agro_eksport_2017.csv", "shop_two_user", "<FTP_PASSWORD_2>")
                End If
            Catch ex As Exception
                DataGridView1.Rows.Insert(0)
                DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
                DataGridView1.Rows(0).Cells(1).Value = ex.Message
            Finally
                Con.Close()
            End Try
        Else
            DataGridView1.Rows.Insert(0)
            DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
            DataGridView1.Rows(0).Cells(1).Value = "Brak pliku firma.dbf"
        End If
    End Function

    ''' <summary>
    ''' Success is detected by comparing the grid row count before and after the attempt: the catch
    ''' adds a row, so an unchanged count means no exception occurred. The whole file is read into
    ''' memory and sent as a single upload request.
    ''' </summary>
    Private Sub FtpUploadFile(ByVal filetoupload As String, ByVal ftpuri As String, ByVal ftpusername As String, ByVal ftppassword As String)
        Dim IleRozpoczelo As Integer
        IleRozpoczelo = DataGridView1.RowCount
        Try
            Dim myFtpWebRequest As FtpWebRequest = DirectCast(WebRequest.Create(ftpuri), FtpWebRequest)
            myFtpWebRequest.Method = WebRequestMethods.Ftp.UploadFile
            myFtpWebRequest.Credentials = New NetworkCredential(ftpusername, ftppassword)
            Dim fileContents As Byte() = File.ReadAllBytes(filetoupload)
            myFtpWebRequest.ContentLength = fileContents.Length
            Using requestStream As Stream = myFtpWebRequest.GetRequestStream
                requestStream.Write(fileContents, 0, fileContents.Length)
                requestStream.Close()
            End Using
        Catch ex As Exception
            DataGridView1.Rows.Insert(0)
            DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
            DataGridView1.Rows(0).Cells(1).Value = ex.Message
            ' After a failure, Label1 shows the retry time computed by the caller, and Timer1
            ' keeps the short interval it set.
            Label1.Text = nastepna_wysylka_po_bledzie
        Finally
            If IleRozpoczelo = DataGridView1.RowCount Then
                DataGridView1.Rows.Insert(0)
                DataGridView1.Rows(0).Cells(0).Value = Format(Now, "HH:mm:ss")
                DataGridView1.Rows(0).Cells(1).Value = "Wysłano na serwer"
                ' For the default 15 minutes this sets 1000 * 60 * 15 = 900000 ms before the next
                ' tick.
                Timer1.Interval = 1000 * (60 * czas_wysylki_normalny)
                Label1.Text = Format(DateTime.Now.AddMinutes(czas_wysylki_normalny), "HH:mm:ss")
            End If
        End Try
    End Sub 'FtpUploadFile

    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing on every change keeps log rows from ever showing as selected.
        DataGridView1.ClearSelection()
    End Sub

    ''' <summary>
    ''' Doubles each backslash and escapes each single quote with a backslash, so "a'b\c" becomes
    ''' "a\'b\\c".
    ''' </summary>
    Public Function format_utf(ByVal tekst As Object)
        Dim wynik As String = ""
        Dim con As Short = 0
        Dim temp As String = ""

        For con = 1 To Len(tekst)
            temp = Mid(tekst, con, 1)
            Select Case temp
                Case "\"
                    temp = "\\"
                Case "'"
                    temp = "\'"
            End Select
            wynik = wynik & temp
        Next
        Return wynik
    End Function


    ''' <summary>
    ''' Turns "dd.mm.yyyy" into "yyyy-mm-dd" by position alone, without validating; any separator
    ''' character at positions 3 and 6 is accepted.
    ''' </summary>
    Public Function txt_to_date(ByVal txt As Object)
        Dim wynik As String
        wynik = ""
        wynik = Mid(txt, 7, 4) & "-" & Mid(txt, 4, 2) & "-" & Mid(txt, 1, 2)
        Return wynik
    End Function

    ''' <summary>
    ''' Same positional slicing as txt_to_date, producing "mm/dd/yyyy".
    ''' </summary>
    Public Function txt_to_date2(ByVal txt As Object)
        Dim wynik As String
        wynik = ""
        wynik = Mid(txt, 4, 2) & "/" & Mid(txt, 1, 2) & "/" & Mid(txt, 7, 4)
        Return wynik
    End Function 'txt_to_date2


    ''' <summary>
    ''' Enforces a "dd.mm.yyyy" pattern while typing, meant to be called from a key event with that
    ''' event's arguments. It checks each position and truncates the text just before the first
    ''' invalid character; for example "32" fails at position 2, because a day starting with 3
    ''' allows only 0 or 1 next, and becomes "3". Returns nothing.
    ''' </summary>
    Public Function txtbox_date(ByVal tbox As TextBox, ByVal e As KeyEventArgs)
        Dim con As Integer
        Dim valid As Boolean
        For con = 1 To Len(tbox.Text)
            valid = True
            If con = 1 Then
                If Mid(tbox.Text, 1, 1) = "0" Or Mid(tbox.Text, 1, 1) = "1" Or Mid(tbox.Text, 1, 1) = "2" Or Mid(tbox.Text, 1, 1) = "3" Then

                Else
                    valid = False
                End If
            End If
            If con = 2 Then
                ' Without parentheses And binds tighter than Or, so this reads: first digit not 3
                ' with any numeric second digit, or first digit 3 with second digit 0 or 1.
                If Mid(tbox.Text, 1, 1) <> "3" And IsNumeric(Mid(tbox.Text, 2, 1)) = True Or Mid(tbox.Text, 1, 1) = "3" And (Mid(tbox.Text, 2, 1) = "0" Or Mid(tbox.Text, 2, 1) = "1") Then

                Else
                    valid = False
                End If
            End If

            If con = 3 Then
                If Mid(tbox.Text, 3, 1) = "." Then


                Else
                    valid = False
                End If
            End If

            If con = 4 Then
                If Mid(tbox.Text, 4, 1) = "0" Or Mid(tbox.Text, 4, 1) = "1" Then

                Else
                    valid = False
                End If
            End If
            If con = 5 Then
                If Mid(tbox.Text, 4, 1) = "0" And IsNumeric(Mid(tbox.Text, 5, 1)) = True Or Mid(tbox.Text, 4, 1) = "1" And (Mid(tbox.Text, 5, 1) = "0" Or Mid(tbox.Text, 5, 1) = "1" Or Mid(tbox.Text, 5, 1) = "2") Then

                Else
                    valid = False
                End If
            End If

            If con = 6 Then
                If Mid(tbox.Text, 6, 1) = "." Then


                Else
                    valid = False
                End If
            End If
            If con = 7 Then
                ' Year digits are limited: the first must be 1 or 2 and the second 0, 1 or 9.
                If Mid(tbox.Text, 7, 1) = "1" Or Mid(tbox.Text, 7, 1) = "2" Then

                Else
                    valid = False
                End If
            End If
            If con = 8 Then
                If Mid(tbox.Text, 8, 1) = "0" Or Mid(tbox.Text, 8, 1) = "1" Or Mid(tbox.Text, 8, 1) = "9" Then

                Else
                    valid = False
                End If
            End If
            If con = 9 Then
                If IsNumeric(Mid(tbox.Text, 9, 1)) Then


                Else
                    valid = False
                End If
            End If
            If con = 10 Then
                If IsNumeric(Mid(tbox.Text, 10, 1)) Then


                Else
                    valid = False
                End If
            End If
            If valid = False Then
                If con = 1 Then
                    tbox.Text = ""
                Else
                    ' Later loop iterations then see empty characters past the new end, fail, and
                    ' cut to the same length again, so the text stays truncated.
                    tbox.Text = Mid(tbox.Text, 1, con - 1)
                    tbox.SelectionStart = tbox.Text.Length
                End If
            End If
        Next
        ' Adds the dot automatically after the day and month, except on Left, Backspace or Delete
        ' so the user can edit backwards.
        If ((Len(tbox.Text) = 2) Or (Len(tbox.Text) = 5)) And e.KeyData <> Keys.Left And e.KeyData <> Keys.Back And e.KeyData <> Keys.Delete Then
            tbox.Text = tbox.Text & "."
            tbox.SelectionStart = tbox.Text.Length
        End If

        ' Moves the caret past a dot at position 2 or 5 while typing forward.
        If tbox.SelectionStart = 2 And e.KeyData <> Keys.Left And e.KeyData <> Keys.Back And e.KeyData <> Keys.Delete Then
            tbox.SelectionStart = 3
        End If
        If tbox.SelectionStart = 5 And e.KeyData <> Keys.Left And e.KeyData <> Keys.Back And e.KeyData <> Keys.Delete Then
            tbox.SelectionStart = 6
        End If

    End Function


    ''' <summary>
    ''' Converts commas to dots and removes character code 160, a non-breaking space used as a
    ''' thousands separator, so "1 234,50" written with that space becomes "1234.50".
    ''' </summary>
    Public Function format_liczby(ByVal tekst As Object)
        Dim wynik As String = ""
        Dim con As Short = 0
        Dim temp As String = ""

        For con = 1 To Len(tekst)
            temp = Mid(tekst, con, 1)
            Select Case temp
                Case ","
                    temp = "."
                Case Chr(160)
                    temp = ""
            End Select
            wynik = wynik & temp
        Next
        Return wynik
    End Function


    ''' <summary>
    ''' Only dots change; commas already in the text are left as they are.
    ''' </summary>
    Public Function kropka_na_przecinek(ByVal tekst As Object)
        Dim wynik As String = ""
        Dim con As Short = 0
        Dim temp As String = ""

        For con = 1 To Len(tekst)
            temp = Mid(tekst, con, 1)
            Select Case temp
                Case "."
                    temp = ","
            End Select
            wynik = wynik & temp
        Next
        Return wynik
    End Function
    Public Function przecinek_na_kropka(ByVal tekst As Object)
        Dim wynik As String = ""
        Dim con As Short = 0
        Dim temp As String = ""

        For con = 1 To Len(tekst)
            temp = Mid(tekst, con, 1)
            Select Case temp
                Case ","
                    temp = "."
            End Select
            wynik = wynik & temp
        Next
        Return wynik
    End Function

End Class
