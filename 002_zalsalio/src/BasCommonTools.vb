' Provides shared helpers for a desktop program: escaping text for SQL literals, formatting dates
' for query strings, reading a key=value settings file, creating folders, reading a registry
' value, printing rebuild statements from an OLE DB database schema, and timing two functions.
' strIniFile must be set before either settings reader runs, because both append it to
' strAppFolder with no separator. SubReadIni fills the shared ColIni collection, while
' FunReadIniValue opens and scans the file again for every key it is asked for.
' GenerateUpdateSQLFromAccess calls GetFullColumnDefinition once per column to build each printed
' column clause.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports System.Globalization
Imports System.Linq
Imports System.Data.OleDb
Imports Microsoft.Win32


Module BasCommonTools

    Public Const xlRight = -4152
    Public Const xlLeft = -4131
    Public Const xlCenter = -4108
    Public Const xlBottom = -4107
    Public Const xlTop = -4160

    Public Const xlPDF = 0
    Public Const xlXLS = 1
    Public Const xlXLSX = 2
    Public Const xlCSV = 3
    Public Const xlTXT = 4
    Public Const xlDOC = 5
    Public Const xlDOCX = 6
    Public Const xlRTF = 7
    Public Const xlHTML = 8
    Public Const xlXML = 9
    Public Const xlXPS = 10
    Public Const xlMHTML = 11
    Public Const xlODS = 12

    Public strProgamName As String

    ''' <summary>
    ''' Holds every line of the last file read by SubReadIni, trimmed and in file order; each call
    ''' assigns a new collection, so a reference taken earlier keeps the old contents.
    ''' </summary>
    Public ColIni As Collection
    Public strIniFile As String

    ''' <summary>
    ''' BaseDirectory normally ends with a directory separator, which is why file names are appended
    ''' to it directly.
    ''' </summary>
    Public strAppFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Public timeSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
    Public dateSeparator As String = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    ''' <summary>
    ''' Built once from the current culture when the module initializes; with "." as date separator
    ''' and ":" as time separator it reads "dd.MM.yyyy HH:mm". A later culture change does not
    ''' update it.
    ''' </summary>
    Public strDateTimeFormat As String = "dd" + CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator + "MM" + CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator + "yyyy" + " " + "HH" + CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator + "mm"
    Public strDateformat As String = "dd" + CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator + "MM" + CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator + "yyyy"

    ''' <summary>
    ''' Trims the text and doubles each apostrophe so it can sit inside a single-quoted SQL literal,
    ''' e.g. " O'Brien " becomes "O''Brien"; null or empty gives an empty string.
    ''' </summary>
    Public Function Cle(ByVal Texti As String) As String

        If String.IsNullOrEmpty(Texti) Then
            Return ""
        End If

        Return Texti.Trim.Replace("'", "''")


    End Function


    ' Puhdistaa syötteen potentiaaliselta SQL-injektiolta
    Public Function Cle1(ByVal input As String) As String

        ' Gives the same result as Cle for every input, including null and empty.
        If String.IsNullOrEmpty(input) Then
            Return ""
        End If

        ' Korjattu merkki: Yleisempi tapa välttää SQL-injektio: ''  tuplapilkku, ei: " & Chr(39)
        Return input.Trim.Replace("'", "''")

    End Function

    ' Formatoi UTC-aikaleiman nykyiseen kulttuuriin
    Public Function FcnUTC(ByVal dateValue As Object) As String

        ' The pattern is rebuilt on each call from the separators captured at startup, so it gives
        ' the same layout as strDateTimeFormat.
        Return Format(dateValue, "dd" + dateSeparator + "MM" + dateSeparator + "yyyy" + " " + "HH" + timeSeparator + "mm")

    End Function

    ' Palauttaa annetun päivämäärän SQL-kelpoisessa muodossa
    Public Function SQLPvm(ByVal dDate As DateTime) As String

        ' Each part is zero-padded and seconds are fixed at 00, so 9:05 on day 3 of month 7 gives
        ' "...-07-03 09:05:00"; the culture separators are not used here.
        Return Format(dDate.Year, "0000") + "-" + Format(dDate.Month, "00") + "-" + Format(dDate.Day, "00") + " " + Format(dDate.Hour, "00") + ":" + Format(dDate.Minute, "00") + ":00"


    End Function

    Public Function FunReadIniValue(strTargetKey As String, strDefault As String) As String
        Try
            ' Määrittele INI-tiedoston polku
            Dim filePath As String = strAppFolder + strIniFile

            ' A missing file returns the default without logging; only exceptions reach LogError.
            If Not File.Exists(filePath) Then
                Return strDefault ' Palautetaan oletusarvo, jos tiedostoa ei ole olemassa
            End If

            ' Luo säännöllinen lauseke, joka etsii avain=arvo-parit
            Dim regex As New Regex("^" & strTargetKey & "=(?<value>.*)$", RegexOptions.IgnoreCase)

            ' Lue tiedoston rivit ja hae haluttu avain
            Using reader As New StreamReader(filePath)
                While Not reader.EndOfStream
                    ' Lines are trimmed before matching, so indentation is allowed, but the key
                    ' must be followed directly by "=", so "Key = 5" does not match; matching
                    ' ignores case, so "KEY=5" matches key "key".
                    Dim line As String = reader.ReadLine().Trim()

                    ' Hae avain-arvo pari rivin perusteella
                    Dim match As Match = regex.Match(line)
                    ' The first matching line wins, and everything after the first "=" is the
                    ' value, so "Path=a=b" yields "a=b".
                    If match.Success Then
                        ' Palauta arvo, jos löydetään
                        Return match.Groups("value").Value
                    End If
                End While
            End Using

            ' Palauta oletusarvo, jos avainta ei löydy
            Return strDefault

        Catch ex As Exception
            ' Käsittele poikkeukset ja kirjaa virheet
            Dim strCurrentMethod As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' Any read failure is passed to LogError and the default is returned, so callers never
            ' see an exception from here.
            LogError(Err, "Error in method " + strCurrentMethod + ": " + ex.Message)

            ' Palauta oletusarvo virhetapauksessa
            Return strDefault
        End Try
    End Function

    ''' <summary>
    ''' The default " " trims to empty, which selects strIniFile; an explicit "" does the same.
    ''' </summary>
    Public Sub SubReadIni(Optional strFilename As String = " ")

        Try

            Dim regex As New Regex("^(?<key>\w+)=(?<value>.*)$")
            ' The file name given, else strIniFile, is appended to strAppFolder with no separator, so
            ' it must be a bare name relative to that folder.
            Dim filePath As String = strAppFolder + If(Trim(strFilename) = "", strIniFile, strFilename)

            ColIni = Nothing
            ' A fresh collection replaces the old one before reading, so a failed read leaves
            ' ColIni empty or holding only the lines read before the failure.
            ColIni = New Collection

            Using reader As New StreamReader(filePath)

                While Not reader.EndOfStream

                    Dim line As String = reader.ReadLine()

                    ' Check if the line matches the pattern key=value
                    Dim match As Match = regex.Match(line)

                    ' Every line is stored whether it matched or not, so comments, section headers
                    ' and blank lines keep their place; the stored copy is trimmed, unlike the raw
                    ' line matched above.
                    ColIni.Add(Trim(line))

                    If match.Success Then
                        Dim key As String = match.Groups("key").Value
                        Dim value As String = match.Groups("value").Value

                    End If
                End While

                reader.Close()

            End Using

        Catch ex As Exception
            Dim strCurrentMethod As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Console.WriteLine("Error in metod " + strCurrentMethod + ": " + ex.Message)
            ' Errors go to both the console and LogError; nothing is rethrown, so callers cannot
            ' tell a failed read from an empty file.
            LogError(Err, "Error in metod " + strCurrentMethod + ": " + ex.Message)

        End Try

    End Sub

    Public Sub CreateFolder(ProgramPath As String)

        ' A trailing backslash is removed, so "C:\Data\" and "C:\Data" are handled alike.
        If Right(ProgramPath, 1) = "\" Then
            ProgramPath = Left(ProgramPath, Len(ProgramPath) - 1)
        End If

        Try

            ' Existence is tested by changing into the folder and back; the saved directory is
            ' restored so the process working directory ends where it started.
            Dim strCurDir As String = CurDir()
            ChDir(ProgramPath)
            ChDir(strCurDir)

        Catch ex As Exception

            ' Only error 76 leads to creating the folder; every other failure is logged.
            If Err.Number = 76 Then
                MkDir(ProgramPath)
            Else
                Dim strCurrentMethod As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " + strCurrentMethod + ": " + ex.Message)
            End If

        End Try

    End Sub


    ' Palauttaa annetun päivämäärän SQL-kelpoisessa muodossa
    Public Function FcnSQLPvm(ByVal dateValue As Object) As String
        ' IsDate accepts Date values and strings that parse as dates in the current culture;
        ' everything else takes the fallback.
        If Not IsDate(dateValue) Then
            ' Anything IsDate rejects, including Nothing, gets 1 January 1900 in the same form.
            Return "#1900/01/01#"
        End If
        Dim d As Date = CDate(dateValue)

        ' Month and day are padded to two digits but the year is not, so month 7 day 3 gives
        ' ".../07/03#"; the # delimiters are the Access date literal form.
        Return "#" & d.Year & "/" & d.Month.ToString("00") & "/" & d.Day.ToString("00") & "#"

    End Function

    Public Function GetDefaultEmailClient() As String

        ' Define the path to the default email client registry key
        Dim mailClientPath As String = "HKEY_CURRENT_USER\Software\Clients\Mail"

        ' Retrieve the value from the registry (May be a string or null)
        Dim rawValue As Object = Registry.GetValue(mailClientPath, "", Nothing)

        ' The key's default value is read; when the key or value is absent GetValue returns the
        ' supplied Nothing, and the fixed message is returned in its place as an ordinary string.
        If rawValue IsNot Nothing Then ' Check if the value is not null before casting to string
            Return rawValue.ToString()
        Else
            Return "No default email client set."
        End If

    End Function

    ''' <summary>
    ''' Output goes only to the console; nothing is executed against the database. Each printed line
    ''' is a VB call such as UpdateWithSQL("CREATE TABLE Orders").
    ''' </summary>
    Public Sub GenerateUpdateSQLFromAccess(ByVal connectionString As String)

        Using connection As New OleDbConnection(connectionString)
            connection.Open()

            ' Lue taulut ja indeksit schema-tiedoista
            Dim tables As DataTable = connection.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "TABLE"})

            ' The tables query is restricted to type TABLE, so views and system tables are not
            ' listed.
            For Each tableRow As DataRow In tables.Rows
                Dim tableName As String = tableRow("TABLE_NAME").ToString()
                Console.WriteLine($"' --- TAULU: {tableName} ---")

                ' ----------------------------------------
                ' 1. KENTÄT JA TARKENNUKSET
                ' ----------------------------------------
                Console.WriteLine($"UpdateWithSQL(""CREATE TABLE {tableName}"")")

                ' The third restriction value is the table name, so only this table's columns come
                ' back.
                Dim columns As DataTable = connection.GetSchema("Columns", New String() {Nothing, Nothing, tableName})

                ' Paras käytäntö DAO Fields-hakuun: Järjestys indeksin mukaan
                Dim sortedColumns As OrderedEnumerableRowCollection(Of DataRow) = columns.AsEnumerable().OrderBy(Function(r) r("ORDINAL_POSITION"))

                ' Columns are printed in ORDINAL_POSITION order, each as its own ALTER TABLE ADD
                ' line after the bare CREATE TABLE line.
                For Each columnRow As DataRow In sortedColumns

                    Dim columnName As String = columnRow("COLUMN_NAME").ToString()
                    Dim fieldDefinition As String = GetFullColumnDefinition(columnRow)

                    Console.WriteLine($"UpdateWithSQL(""ALTER TABLE {tableName} ADD {columnName} {fieldDefinition}"")")

                Next

                ' ----------------------------------------
                ' 2. INDEKSIT JA AVAIMET
                ' ----------------------------------------

                Dim indexes As DataTable = connection.GetSchema("Indexes", New String() {Nothing, Nothing, Nothing, Nothing, tableName})

                ' A table without indexes prints no index lines but still gets the closing marker.
                If indexes IsNot Nothing AndAlso indexes.Rows.Count > 0 Then

                    ' The Indexes schema has one row per indexed column, so grouping by INDEX_NAME
                    ' gathers a multi-column index into one statement; its column list follows the
                    ' order the rows arrive in.
                    Dim groupedIndexes = indexes.AsEnumerable() _
                                                    .GroupBy(Function(r) r("INDEX_NAME").ToString())

                    Dim currentIndexName As String = "Tuntematon"

                    For Each indexGroup In groupedIndexes

                        Try
                            ' currentIndexName is set first so the error line below can name the
                            ' index that failed.
                            currentIndexName = indexGroup.Key

                            ' Ohitetaan järjestelmäavaimet
                            If currentIndexName.StartsWith("Reference") _
                               Or currentIndexName.StartsWith("{") Then
                                Continue For
                            End If

                            Dim firstRow As DataRow = indexGroup.First()
                            Dim indexColumnsList As String = String.Join(", ", indexGroup.Select(Function(r) r("COLUMN_NAME").ToString()).ToArray())

                            ' PRIMARY_KEY and UNIQUE are read from the group's first row, with
                            ' DBNull counted as False; primary wins over unique, so an index
                            ' flagged both prints only a constraint such as PK_Orders PRIMARY KEY
                            ' (OrderId).
                            Dim isPrimary As Boolean = If(IsDBNull(firstRow("PRIMARY_KEY")), False, CBool(firstRow("PRIMARY_KEY")))
                            Dim isUnique As Boolean = If(IsDBNull(firstRow("UNIQUE")), False, CBool(firstRow("UNIQUE")))

                            If isPrimary Then
                                ' Primaariavain
                                Console.WriteLine($"UpdateWithSQL(""ALTER TABLE {tableName} ADD CONSTRAINT PK_{tableName} PRIMARY KEY ({indexColumnsList})"")")
                            ElseIf isUnique Then
                                ' Uniikki-indeksi - luodaan indeksi, koska rajoite on usein pakko tehdä alter table -kutsulla.
                                Console.WriteLine($"UpdateWithSQL(""CREATE UNIQUE INDEX {currentIndexName} ON {tableName} ({indexColumnsList})"")")
                            Else
                                ' Muut indeksit
                                Console.WriteLine($"UpdateWithSQL(""CREATE INDEX {currentIndexName} ON {tableName} ({indexColumnsList})"")")
                            End If

                        Catch ex As Exception
                            ' A failure on one index prints a VB comment line and the loop carries
                            ' on with the next index.
                            Console.WriteLine($"' Virhe indeksissä {currentIndexName}: {ex.Message}")
                        End Try
                    Next
                End If

                Console.WriteLine("' --- Taulu valmis ---" & vbCrLf)

            Next
        End Using

    End Sub

    ''' <summary>
    ''' Muodostaa täydellisen sarakemäärittelyn (Tyyppi, Pituus, Null, Oletus).
    ''' </summary>
    ''' <param name="row">DataRow, joka sisältää sarakkeen tiedot GetSchema("Columns") -kyselystä.</param>
    ''' <returns>Merkkijono, joka sisältää sarakkeen SQL-alkutietomäärittelyn.</returns>
    Private Function GetFullColumnDefinition(ByVal row As DataRow) As String

        ' DATA_TYPE holds OLE DB type codes; the Select below maps six of them, and any other code
        ' falls back to Text(255).
        Dim dataType As Integer = CInt(row("DATA_TYPE"))

        Dim maxLength As Integer

        ' A DBNull length, as for non-text columns, becomes 0.
        If IsDBNull(row("CHARACTER_MAXIMUM_LENGTH")) Then
            maxLength = 0
        Else
            maxLength = CInt(row("CHARACTER_MAXIMUM_LENGTH"))
        End If

        ' A missing IS_NULLABLE counts as nullable, so no NOT NULL is added.
        Dim isNullable As Boolean = If(IsDBNull(row("IS_NULLABLE")), True, CBool(row("IS_NULLABLE")))
        Dim defaultValue As Object = row("COLUMN_DEFAULT")
        Dim isAutoIncrement As Boolean = False

        ' --- Tarkista AUTOINCREMENT (Access-spesifisesti) ---
        If dataType = 3 Then
            ' Tarkista, ettei kenttä ole "Read-only"
            Dim isReadOnly As Boolean = False
            If row.Table.Columns.Contains("IS_READONLY") Then
                isReadOnly = If(IsDBNull(row("IS_READONLY")), False, CBool(row("IS_READONLY")))
            End If

            ' Autoincrement is detected only for type 3 columns whose schema has a FLAGS column;
            ' otherwise the column stays a plain Integer.
            If row.Table.Columns.Contains("FLAGS") Then

                Dim flags As Integer
                If IsDBNull(row("FLAGS")) Then
                    flags = 0
                Else
                    flags = CInt(row("FLAGS"))
                End If

                ' Tarkista, onko 16-bitti (AUTOINCREMENT) asetettu
                If (flags And 16) = 16 Then
                    ' AUTOINCREMENT=16, READONLY=8. Avainkenttä on AUTOINCREMENT, jos READONLY-bitti ei ole asetettu.
                    If (flags And 8) = 0 Then
                        ' FLAGS 16 gives AUTOINCREMENT; FLAGS 24 also has bit 8 set and stays
                        ' Integer.
                        isAutoIncrement = True
                    End If
                End If

            End If

        End If

        ' --- Määritä tietotyyppi (Type) ja Pituus (Size) ---
        ' Tietotyyppi DAO-nimineen
        Dim typeName As String = ""

        If isAutoIncrement Then
            typeName = "AUTOINCREMENT"
        Else
            Select Case dataType

                Case 130 ' DbChar (Text)
                    ' Lengths over 255 or unknown are capped: 300 or 0 gives Text(255), while 50
                    ' gives Text(50).
                    typeName = If(maxLength > 255 Or maxLength <= 0, "Text(255)", $"Text({maxLength})")
                Case 3 ' DbInt (Long Integer)
                    typeName = "Integer"
                Case 11 ' DbBoolean (Yes/No)
                    typeName = "Bit"
                Case 7 ' DbDate (Date/Time)
                    typeName = "DateTime"
                Case 6  ' DbCurrency
                    typeName = "Decimal"
                Case 5 ' DbDouble (Double)
                    typeName = "Double"
                Case Else ' Oletus
                    typeName = "Text(255)"
            End Select

        End If

        ' --- Rakenna perusmäärittely ---
        Dim fieldDefinition As String = typeName

        ' Autoincrement columns get neither NOT NULL nor DEFAULT.
        If Not isAutoIncrement Then

            ' --- Lisätarkistukset (vain ei-avainkentille) ---

            ' 1. NULL-rajoitus (pakollinen)
            If isNullable = False Then fieldDefinition &= " NOT NULL"

            ' 2. DEFAULT-arvo (jos olemassa)
            If Not IsDBNull(defaultValue) Then

                ' Double quotes, apostrophes and spaces are stripped from both ends, so a stored
                ' default of 'abc' becomes abc and is re-quoted below as DEFAULT 'abc'; a default
                ' that strips to empty adds nothing.
                Dim defaultString As String = defaultValue.ToString().Trim("""' ".ToCharArray())

                If Not String.IsNullOrEmpty(defaultString) Then

                    ' Käsitellään erikseen logiikka: Päivämäärä (#), Teksti ('), Numerot

                    If dataType = 7 Then
                        ' Päivämäärän ja ajan oletusarvot
                        If Not defaultString.StartsWith("#") Then defaultString = $"#{defaultString}#"
                        ' Date defaults are wrapped in # unless they already begin with one.
                        fieldDefinition &= $" DEFAULT {defaultString}"

                    ElseIf dataType = 130 Then
                        ' Tekstin oletusarvot (vain yksittäinen lainausmerkki)
                        fieldDefinition &= $" DEFAULT '{defaultString}'"

                    Else
                        ' Numeeriset ja muut oletusarvot
                        fieldDefinition &= $" DEFAULT {defaultString}"
                    End If

                End If

            End If
        End If

        ' A required text column of length 50 with default 'x' yields "Text(50) NOT NULL DEFAULT
        ' 'x'".
        Return fieldDefinition

    End Function

    Public Sub ComparePerformance(testName As String, vanhaTapa As Func(Of Long), uusiTapa As Func(Of Long))

        Dim sw As New Stopwatch()

        ' 1. Mittaa VANHA tapa
        sw.Start()
        Dim tulosVanha = vanhaTapa.Invoke()
        sw.Stop()
        Dim timeVanha As Long = sw.ElapsedMilliseconds
        ' Reset clears the elapsed time so the second measurement does not include the first; each
        ' delegate runs exactly once.
        sw.Reset()

        ' 2. Mittaa UUSI tapa
        sw.Start()
        Dim tulosUusi = uusiTapa.Invoke()
        sw.Stop()
        Dim timeUusi As Long = sw.ElapsedMilliseconds

        ' 3. Raportoi
        Dim report As String = $"Test: {testName}" & vbCrLf &
                               "----------------------------" & vbCrLf &
                               $"OLD METHOD: {timeVanha} ms (Result: {tulosVanha})" & vbCrLf &
                               $"NEW METHOD: {timeUusi} ms (Result: {tulosUusi})" & vbCrLf &
                               "----------------------------" & vbCrLf &
                               $"Speedup: {If(timeUusi > 0, (timeVanha / timeUusi).ToString("N2"), "N/A")} x faster"

        ' Speedup divides the old time by the new one as a Double shown with two decimals: 300 ms
        ' old and 120 ms new gives 2.50. ElapsedMilliseconds counts whole milliseconds, so a very
        ' fast new run reads 0 and shows N/A. The message box blocks until it is closed.
        MessageBox.Show(report, "Performance Toolkit", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Module
