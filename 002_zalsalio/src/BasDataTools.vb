' Collects the data-access helpers of a WinForms program that works either against an Access file
' through OleDb or against SQL Server through SqlClient. CreateConnection picks the provider from
' the connection-string text. Several helpers take SQL text, open a fresh connection from the
' shared strConnectCommand field, run one command and close it. On failure they log through
' LogError and return an empty or default value instead of throwing, while the variants that take
' a connection use the caller's open connection and leave it open. The schema builders send one
' DDL statement per UpdateWithSQL call, so strConnectCommand must already point at an empty
' database, such as one made by CreateNewAccessDatabase. Other routines back up, restore and
' compact the database file and backfill MD5 hashes for datasheet rows.
Imports System.Data.Common
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Module members are shared process-wide, so the connection strings and flags below act as global
''' state for every helper that takes no connection argument.
''' </summary>
Module BasDataTools

    ''' <summary>
    ''' Starts False and is not assigned anywhere in this module; FcnIsSQLServerLive returns its
    ''' probe result instead of writing here, so a caller has to store it.
    ''' </summary>
    Public blnSqlServerLives As Boolean = False
    ''' <summary>
    ''' Becomes True only after CreateNewAccessDatabase finishes the ADOX create without an
    ''' exception; nothing here resets it to False.
    ''' </summary>
    Public blnDatabaseCreated As Boolean = False

    Public blnOwnVersion As Boolean = False

#Region "Muuttujat"

    ''' <summary>
    ''' Default connection string for UpdateWithSQL, FcnGetValue, GetRowCount, GetRowCountOld and
    ''' GetDataRowWithSQL, and the string FcnMainDatabaseSQLServer classifies. It is Nothing until
    ''' assigned, and the StartsWith call in CreateConnection then fails, so it must be set before
    ''' any of those run.
    ''' </summary>
    Public strConnectCommand As String
    Public strConnectCommandLocal As String = ""
    Public strConnectCommandServer As String = ""
    Public strSqlCatalog As String = ""
    Public strSQLServername As String = ""
    ''' <summary>
    ''' Used only by FcnIsSQLServerLive, which opens a SqlConnection with it directly and so
    ''' bypasses both CreateConnection and strConnectCommand.
    ''' </summary>
    Public connectionStringSQL As String = "User ID=dbuser;Password=YOUR_PASSWORD;Initial Catalog=navalmembers;Data Source=sqlserver.example,19653"
    ''' <summary>
    ''' Every routine here that runs SQL declares its own parameter named sSQL or SQL, which shadows
    ''' this field, so the field itself is not read in this module.
    ''' </summary>
    Public sSQL As String

    ''' <summary>
    ''' Joined to the backup file name by plain concatenation in SubMakeBackup and SubMakeBackupFin,
    ''' so it must end with a directory separator.
    ''' </summary>
    Public strSecurityFolder As String
    ''' <summary>
    ''' File name of the database. It is appended to strAppFolder for the backup copy and the DAO
    ''' access, and it also forms the tail of each backup file name.
    ''' </summary>
    Public strDatabase As String
    ''' <summary>
    ''' CreateNewAccessDatabase takes its own strProvider parameter, which shadows this field inside
    ''' that function.
    ''' </summary>
    Public strProvider As String

    Public SQLConnect As Boolean
    ''' <summary>
    ''' Written by FcnMainDatabaseSQLServer each time it runs, as a stored copy of its return value.
    ''' </summary>
    Public SQLServer As Boolean

#End Region

    ''' <summary>
    ''' Picks the ADO.NET provider from the text of the string and returns an unopened connection
    ''' that the caller must open, close and dispose. A string starting with
    ''' "Provider=Microsoft.ACE.OLEDB.12.0;" gives an OleDbConnection. A string like "Data
    ''' Source=server;User ID=u;..." gives a SqlConnection, because its lowercased text contains
    ''' "user id=".
    ''' </summary>
    Public Function CreateConnection(strConnectCommand As String) As IDbConnection
        ' The prefix test is case-sensitive and is checked first, so an OleDb string that also
        ' carries a User ID still goes to OleDb.
        If strConnectCommand.StartsWith("Provider=Microsoft.") Then
            Return New System.Data.OleDb.OleDbConnection(strConnectCommand)
        ElseIf LCase(strConnectCommand).Contains("user id=") Then
            ' Only SQL Server strings that contain a user id reach this branch. A string using
            ' integrated security without one matches neither test and falls through to the
            ' exception.
            Return New System.Data.SqlClient.SqlConnection(strConnectCommand)
        Else
            ' Thrown rather than returning Nothing. Only UpdateWithSQL and
            ' UpdateWithSQLandConnection create the connection inside their Try and log this; the
            ' other callers here let it reach their own caller.
            Throw New ArgumentException("AnKnown connection type", NameOf(strConnectCommand))
        End If
    End Function


    ''' <summary>
    ''' Checks system for 64-bit OS vs 32-bit Process compatibility with Jet 4.0 (Access 2003 .mdb files).
    ''' </summary>
    ''' <param name="isNewMode">True if using .accdb features (ACE provider)</param>
    Public Sub CheckSystemCompatibility(isNewMode As Boolean)
        ' IntPtr.Size is 8 only when the process itself runs as 64-bit, so this detects the
        ' process bitness, not the OS. A 32-bit build on 64-bit Windows gives False and skips the
        ' check.
        Dim is64BitProcess As Boolean = (IntPtr.Size = 8)

        ' If running as a 64-bit process in new mode
        If is64BitProcess And isNewMode Then
            ' Check if the ACE provider is registered
            If Not IsProviderAvailable("Microsoft.ACE.OLEDB.12.0") Then
                ' Reached only for a 64-bit process in the new mode when neither registry lookup
                ' finds the provider; every other combination returns with no message.
                Dim msg = "64-bit ACE Provider is not installed on this system." & vbCrLf & vbCrLf &
                      "Please either:" & vbCrLf &
                      "1. Use the 32-bit version of this application (recommended for .mdb/Jet 4.0)." & vbCrLf &
                      "2. Install 'Microsoft Access Database Engine 2016 (x64)' to use .accdb files."
                ' Environment.Exit ends the whole process right after the dialog closes, with exit
                ' code 0, so the caller never resumes in this case.
                MsgBox(msg, vbCritical, "Compatibility Warning")
                Environment.Exit(0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Treats the provider as installed when HKEY_CLASSES_ROOT has a key named after it or a key
    ''' under CLSID with that name; only the existence of the key is checked, not its contents. Any
    ''' registry exception, such as denied access, yields False.
    ''' </summary>
    Private Function IsProviderAvailable(providerName As String) As Boolean
        Try
            ' Check classic class name strings or 32-bit CLSID registry
            Dim clsidPath = "CLSID\" & providerName
            ' VB's Using accepts a Nothing resource, so a missing key just skips the Return and
            ' disposes nothing.
            Using keyLoad = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(providerName)
                If keyLoad IsNot Nothing Then Return True
            End Using
            Using keyClsid = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(clsidPath)
                If keyClsid IsNot Nothing Then Return True
            End Using
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs one non-query on a connection that the caller owns and has already opened; it is not
    ''' closed here. The argument is passed where SqlCommand expects a SqlConnection, so it must
    ''' really be one; any other DbConnection fails at that conversion inside the Try and is logged
    ''' like a SQL error.
    ''' </summary>
    Public Sub UpDataWithSQLserver(ByVal connection As DbConnection, ByVal sSQL As String)
        Try

            ' Luo SQL-komennon
            Dim command As New SqlClient.SqlCommand(sSQL, connection)

            ' Suorita komento
            command.ExecuteNonQuery()
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' Failures go to LogError together with the method name read through reflection and
            ' are not rethrown, so the caller gets no signal that the statement failed.
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Tarkistaa onko tietokantaa, jos ei ole, niin kopioi varmuuskopion tilalle.
    ''' </summary>
    ''' <param name="strDatabase">Tietokannan nimi</param>
    ''' <param name="strDatabaseCopy">Varmuuskopion nimi</param>
    ''' <returns>True, jos varmuuskopiointi onnistui, false jos ei</returns>
    Public Function CheckIfDataBaseExist(ByVal strDatabase As String, ByVal strDatabaseCopy As String) As Boolean

        ' Polku varmuuskopiotiedostoon
        Dim backupFilePath As String = Path.Combine(Application.StartupPath, strDatabaseCopy)

        ' Polku tietokantaan
        Dim databaseFilePath As String = Path.Combine(Application.StartupPath, strDatabase)

        ' Tarkista, onko tietokanta jo olemassa
        If Not File.Exists(databaseFilePath) Then
            ' Tietokantaa ei ole olemassa, mutta varmuuskopiotiedosto on olemassa
            If File.Exists(backupFilePath) Then
                ' The restore runs only when the database file is missing and the backup exists,
                ' both resolved against Application.StartupPath. Copy errors are not caught and
                ' reach the caller.
                File.Copy(backupFilePath, databaseFilePath, True)
                Return True
            End If
        End If
        ' False covers both "database already present" and "no backup to restore from", so a
        ' caller cannot tell those two cases apart by this result alone.
        Return False
    End Function

    ''' <summary>
    ''' Lukee tiedoston tavuina.
    ''' </summary>
    ''' <param name="filePath">Tiedoston polku.</param>
    ''' <returns>Byte-taulukko, joka sisältää tiedoston sisällön.</returns>
    Public Function ReadFileBytes(ByVal filePath As String) As Byte()
        ' Any read error is shown to the user and turned into Nothing, so callers must test the
        ' result for Nothing before using its length.
        Try
            ' Lue tiedoston sisältö tavuina ja palauta byte-taulukko
            Return File.ReadAllBytes(filePath)

        Catch ex As Exception
            ' Näytä virheilmoitus
            MessageBox.Show("Virhe tiedoston lukemisessa: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Has no error handling and no connection management. The connection must already be open, and
    ''' the caller must close the returned reader before running another command on the same
    ''' connection.
    ''' </summary>
    Public Function ExecuteReader(ByVal SQL As String, ByVal connection As IDbConnection) As IDataReader
        Dim command = connection.CreateCommand()
        command.CommandText = SQL
        Return command.ExecuteReader()
    End Function

    ''' <summary>
    ''' Opens a fresh connection from strConnectCommand for every statement and closes it
    ''' afterwards, so consecutive calls share no transaction. Passing NoLogWriting:=True makes a
    ''' failing statement completely silent. The schema builders below pass False, so each failing
    ''' DDL step is logged and the next one still runs.
    ''' </summary>
    Public Sub UpdateWithSQL(ByVal sSQL As String, Optional NoLogWriting As Boolean = False)
        Dim connection As IDbConnection = Nothing
        Try
            ' An unrecognised or Nothing strConnectCommand throws here, inside the Try, so it is
            ' logged like a SQL error. The connection then stays Nothing and the Finally skips
            ' Close.
            connection = CreateConnection(strConnectCommand)
            connection.Open()
            Dim command = connection.CreateCommand() ' Luo komentoobjekti
            command.CommandText = sSQL

            command.ExecuteNonQuery() ' Suorita KOMENTO = INSERT INTO / UPDATE

        Catch ex As Exception
            If Not NoLogWriting Then
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            End If

        Finally
            ' Close runs on success and on failure alike, so the per-call connection never
            ' outlives its statement.
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Every error is logged and then swallowed, so the caller cannot tell whether the statement
    ''' ran.
    ''' </summary>
    Public Sub UpdateWithSQLandConnection(ByVal sSQL As String, ByVal strConnection As String)
        Dim connection As IDbConnection = Nothing
        Try
            ' Uses the explicit strConnection instead of the shared strConnectCommand, so a caller
            ' can target a second database; otherwise it behaves like UpdateWithSQL with logging
            ' always on.
            connection = CreateConnection(strConnection)
            connection.Open()
            Dim command = connection.CreateCommand() ' Luo komentoobjekti
            command.CommandText = sSQL

            command.ExecuteNonQuery() ' Suorita KOMENTO = INSERT INTO / UPDATE
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
        Finally
            If connection IsNot Nothing Then connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row of the query, converted to T. Nothing or DBNull
    ''' gives Nothing, which VB turns into T's default: 0 for Integer, Nothing for String, False for
    ''' Boolean. A failed query or conversion also returns that default after logging, so 0 can mean
    ''' either a real zero or an error.
    ''' </summary>
    Public Function FcnGetValue(Of T)(ByVal sSQL As String) As T

        ' Both Using blocks dispose the command and the connection on every exit path, including
        ' the Returns inside the Try.
        Using connection = CreateConnection(strConnectCommand)
            Using command = connection.CreateCommand()
                command.CommandText = sSQL

                Try
                    connection.Open()

                    Dim result = command.ExecuteScalar()

                    ' Pakkokonversio tyypin T mukaan jos arvo ei ole null tai DBNull
                    If result Is Nothing OrElse result Is DBNull.Value Then
                        Return Nothing
                    Else
                        ' Convert.ChangeType widens and narrows: an Int32 of 5 with T = String
                        ' gives "5", and a Decimal 3.7 with T = Integer rounds to 4. It does not
                        ' accept Nullable types, so T = Integer? throws here and the catch returns
                        ' Nothing.
                        Return CType(Convert.ChangeType(result, GetType(T)), T)
                    End If

                Catch ex As Exception
                    Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                    LogError(Err, $"Error in method {methodName} [{GetType(T).Name}]: {ex.Message}")
                    Return Nothing
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lukee arvon datareaderista sarakkeen nimen perusteella, ja yrittää muuntaa sen halutulle tyypille.
    ''' Esim:  dim qDate as DateTime = DataReader.GetValueOrDefault(Of Datetime)("qDate")  
    ''' </summary>
    ''' <typeparam name="T">Haluttu tyyppi (esim. Integer, String, DateTime)</typeparam>
    ''' <param name="reader">IDataReader-instanssi</param>
    ''' <param name="columnName">Sarakkeen nimi</param>
    ''' <returns>Arvo tyyppiin T muunnettuna tai T:n oletusarvo jos puuttuu/epäkelpo</returns>
    Public Function GetValueOrDefault(Of T)(reader As IDataReader, columnName As String) As T
        ' GetOrdinal and GetValue sit outside the Try, so an unknown column name throws to the
        ' caller; only the conversion step falls back to the default.
        Dim ordinal = reader.GetOrdinal(columnName)
        Dim rawValue = reader.GetValue(ordinal)

        ' DBNull gives T's default, for example 0 for Integer, Nothing for String and the zero
        ' date for DateTime.
        If rawValue Is DBNull.Value Then
            Return Nothing
        End If

        ' Conversion example: a text column holding "12" with T = Integer gives 12, while "abc"
        ' fails and returns 0 instead of throwing.
        Try
            ' Muunna mahdollisimman järkevästi tyyppiin T
            Return CType(Convert.ChangeType(rawValue, GetType(T)), T)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts rows by reading the whole result on the client, so it returns how many rows the query
    ''' yields, not a COUNT value; "SELECT COUNT(*) ..." returns 1. The connection belongs to the
    ''' caller, must be open, and is left open.
    ''' </summary>
    Public Function GetRowCountWithConnection(ByVal connection As DbConnection, ByVal SQL As String) As Integer
        Dim recordCount As Integer = 0

        Try
            Dim command = connection.CreateCommand()
            command.CommandText = SQL
            Using reader = command.ExecuteReader()

                While reader.Read()
                    recordCount += 1
                End While
            End Using
            Return recordCount
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' 0 is also the error result, so an empty result and a failed query look the same to
            ' the caller.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Expects a scalar query such as "SELECT COUNT(*) FROM qsos" and returns that value. Unlike
    ''' the reader-counting variants, a plain SELECT here returns the first column of the first row
    ''' converted to Int32, not a row count.
    ''' </summary>
    Public Function GetRowCount(ByVal SQL As String) As Integer
        Using connection = CreateConnection(strConnectCommand)
            Try
                Dim command = connection.CreateCommand()
                command.CommandText = SQL
                connection.Open()

                Dim result = command.ExecuteScalar()
                ' Only Nothing (no rows) maps to 0 directly. A DBNull, as from MAX over no rows,
                ' makes Convert.ToInt32 throw, so it comes back as 0 through the catch along with
                ' a log entry.
                Return If(result IsNot Nothing, Convert.ToInt32(result), 0)

            Catch ex As Exception
                Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
                Return 0
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Counts rows like GetRowCountWithConnection, but on its own connection from
    ''' strConnectCommand. Open is called before the Try, so a connection failure reaches the caller
    ''' instead of being logged and returned as 0.
    ''' </summary>
    Public Function GetRowCountOld(ByVal SQL As String) As Integer

        Dim connection = CreateConnection(strConnectCommand)
        connection.Open()
        Dim recordCount As Integer = 0
        Try
            Dim command = connection.CreateCommand()
            command.CommandText = SQL

            Using reader = command.ExecuteReader()

                While reader.Read()

                    recordCount += 1
                End While
            End Using
            Return recordCount
        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return 0
        Finally
            If connection.State = ConnectionState.Open Then
                connection.Close() ' Sulje yhteys lopuksi
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, on a caller-owned open connection. An
    ''' empty string results from no rows, from a DBNull value (its ToString is empty) and from an
    ''' error, so "" alone does not tell these cases apart.
    ''' </summary>
    Public Function GetDataRowWithSQLWithConnection(ByVal connection As DbConnection, ByVal Sql As String) As String
        Dim reader As IDataReader = Nothing
        Dim command As IDbCommand

        Try
            command = connection.CreateCommand()
            command.CommandText = Sql
            reader = command.ExecuteReader()

            If reader.Read Then
                Return reader.GetValue(0).ToString
            Else
                Return ""
            End If

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""

        Finally
            ' The connection is the caller's and stays open; only the reader is closed.
            If reader IsNot Nothing Then reader.Close()
        End Try

    End Function

    ''' <summary>
    ''' Does the same first-value lookup on a connection built from strConnectCommand. Creating and
    ''' opening the connection happen before the Try, so those failures throw to the caller; only
    ''' command errors are logged and returned as an empty string.
    ''' </summary>
    Public Function GetDataRowWithSQL(ByVal SQL As String) As String
        Dim connection As IDbConnection = CreateConnection(strConnectCommand)
        Dim reader As IDataReader
        connection.Open()
        Try
            Dim command = connection.CreateCommand()
            command.CommandText = SQL
            reader = command.ExecuteReader()

            If reader.Read Then
                Return reader.GetValue(0).ToString
            Else
                Return ""
            End If

        Catch ex As Exception
            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            Return ""
        Finally
            If connection.State = ConnectionState.Open Then
                connection.Close() ' Sulje yhteys lopuksi
            End If
        End Try
    End Function

    ''' <summary>
    ''' Probes reachability by opening a SqlConnection with connectionStringSQL; success returns
    ''' True and the Using closes the connection at once. Any failure, including bad credentials or
    ''' a timeout, returns False, and the call can block for up to the connect timeout in effect
    ''' before that happens.
    ''' </summary>
    Public Function FcnIsSQLServerLive() As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionStringSQL)
                connection.Open()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the database file to strSecurityFolder under a new name. The name is a Finnish
    ''' prefix, then the current time as day.month.year hour.minute.second with dots instead of
    ''' colons, then a space and strDatabase. Two backups started within the same second therefore
    ''' produce the same name.
    ''' </summary>
    Public Sub SubMakeBackupFin(Optional ByVal Viesti As Boolean = False)
        Try

            ' strAppFolder and strDatabase are joined with & rather than Path.Combine, so
            ' strAppFolder must end with a separator, as must strSecurityFolder.
            FileCopy(strAppFolder & strDatabase, strSecurityFolder & "Varmuuskopio " & Format(Now, "dd.MM.yyyy HH.mm.ss ") & strDatabase)

            If Viesti Then
                MsgBox("Varmuuskopio luotu onnistuneesti!", MsgBoxStyle.Information, "Varmuuskopio")
            End If

        Catch ex As Exception

            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' Käsittele virhe tarvittaessa
            Console.WriteLine("Error in metod " & methodName & ": " & ex.Message)
            ' The failure is written to the console and to LogError. Then, whatever the cause, the
            ' user sees the same message saying the database is still open.
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            MsgBox("Tietokanta on vielä käytössä/avoinna !" & vbLf & _
                   "Sulje kanta ennen varmistusta", MsgBoxStyle.Critical, "Varmistus virhe")
        End Try
    End Sub

    ''' <summary>
    ''' English-text counterpart of SubMakeBackupFin, with an English file-name prefix; failures go
    ''' only to LogError, not to the console.
    ''' </summary>
    Public Sub SubMakeBackup(Optional ByVal blnMessage As Boolean = False)
        Try

            FileCopy(strAppFolder & strDatabase, strSecurityFolder & "Backup " & Format(Now, "dd.MM.yyyy HH.mm.ss ") & strDatabase)

            If blnMessage Then
                MsgBox("Backups created successfully!", MsgBoxStyle.Information, "Backup")
            End If

        Catch ex As Exception

            Dim methodName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            LogError(Err, "Error in metod " & methodName & ": " & ex.Message)
            ' Every exception, not only a locked file, leads to this "still open" message, so the
            ' log entry holds the real cause.
            MsgBox("The databases are still open/in use !" & vbLf & _
                "Close other windows before backup", MsgBoxStyle.Critical, "Backup failed")
        End Try
    End Sub

    ''' <summary>
    ''' Classifies strConnectCommand by an exact, case-sensitive prefix. Only the ACE 12.0 OleDb
    ''' prefix with its semicolon counts as Access and returns False; every other string, including
    ''' an OleDb string for another provider, returns True. The result is also stored in SQLServer.
    ''' </summary>
    Public Function FcnMainDatabaseSQLServer() As Boolean
        ' Tarkista onko kanta SQL-serveri vai accesskanta
        ' False -> mdb
        ' True -> SQL Server tai SQL Compact Edition

        If strConnectCommand.StartsWith("Provider=Microsoft.ACE.OLEDB.12.0;") Then
            SQLServer = False
            Return False
        Else
            SQLServer = True
            Return True
        End If

    End Function

    ''' <summary>
    ''' Creates an empty Access file through late-bound ADOX, which requires Option Strict Off.
    ''' strProvider must end with a semicolon, because "Data Source=" is appended directly:
    ''' "Provider=Microsoft.ACE.OLEDB.12.0;" plus a path gives "Provider=...;Data
    ''' Source=&lt;fullPath&gt;;".
    ''' </summary>
    Public Function CreateNewAccessDatabase(ByVal fullPath As String, ByVal strProvider As String, Optional ByVal blnDeleteOld As Boolean = False) As Boolean
        Try

            ' With blnDeleteOld, an existing file is removed first, and a locked file makes the
            ' function return False. Without it, an existing file is left alone and the function
            ' returns False. Either way, True means a newly created file.
            If blnDeleteOld Then
                ' Poista vanha tietokanta, jos se on olemassa ja blnDeleteOld on True
                Try
                    File.Delete(fullPath)
                Catch ex As Exception
                    ' Virhe vanhan tietokannan poistamisessa. Tiedosto voi olla käytössä.
                    Return False
                End Try
            Else
                ' Tarkista, että tietokantatiedostoa ei ole olemassa
                If File.Exists(fullPath) Then
                    Return False
                End If
            End If

            Dim catalog As Object = CreateObject("ADOX.Catalog")
            Dim connectionString As String = strProvider & "Data Source=" & fullPath & ";"

            ' Luo tietokanta
            catalog.Create(connectionString)

            ' Vapauta ADOX.Catalog-objekti muistista
            If catalog IsNot Nothing Then
                ' ReleaseComObject drops the COM reference immediately instead of waiting for
                ' garbage collection.
                Marshal.ReleaseComObject(catalog)
                catalog = Nothing
            End If

            blnDatabaseCreated = True
            Return True

        Catch ex As Exception
            ' Any ADOX error, such as a missing provider or a bad path, is shown to the user and
            ' reported as False.
            MsgBox("Fail: " & ex.Message, MsgBoxStyle.Critical)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Builds the datasheet and category tables with Access DDL (AUTOINCREMENT, LONGBINARY, Now())
    ''' through UpdateWithSQL, so strConnectCommand must already point at the new Access file. Each
    ''' statement runs and fails independently: if CREATE TABLE fails, every following ALTER on that
    ''' table fails too and is only logged.
    ''' </summary>
    Public Sub SubCreateTietovarastoDatabase()
        ' Create Table for Datasheet
        UpdateWithSQL("CREATE TABLE [datasheet] ([Id] AUTOINCREMENT CONSTRAINT PK_datasheet PRIMARY KEY)", False)
        UpdateWithSQL("ALTER TABLE [datasheet] ADD COLUMN [haku] TEXT(255)", False)
        UpdateWithSQL("ALTER TABLE [datasheet] ADD COLUMN [datafieldnew] LONGBINARY", False)
        UpdateWithSQL("ALTER TABLE [datasheet] ADD COLUMN [arkisto] Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE [datasheet] ADD COLUMN [RTF_Hash] char(32) NULL", False)
        UpdateWithSQL("ALTER TABLE [datasheet] ADD COLUMN [saved] DateTime NOT NULL DEFAULT Now()", False)
        ' Indexes haku, the keyword column that InitializeHashes also folds into each row's hash.
        UpdateWithSQL("CREATE INDEX idxHaku ON [datasheet] ([haku])", False)

        ' Kategorio taulu
        UpdateWithSQL("CREATE TABLE [category] ([Id] AUTOINCREMENT CONSTRAINT PK_categoryt PRIMARY KEY)", False)
        UpdateWithSQL("ALTER TABLE [category] ADD COLUMN [kategoria] TEXT(255)", False)
        UpdateWithSQL("ALTER TABLE [category] ADD COLUMN [koodi] Integer NOT NULL DEFAULT 0", False)

        ' Lisätään kategoriat
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Kaikki', -1)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Luokittelemattomat', 0)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Yhteystiedot', 1)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Sarjanumerot', 2)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Kuvat', 3)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Asiakirjat', 4)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Koodit', 5)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Arkisto', 6)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Ajoneuvot', 7)", False)
        UpdateWithSQL("Insert into category (kategoria, koodi) values ('Ohjeet', 8)", False)

        Dim dbe, db, tbl, fld As Object
        Dim fldType As Short
        Dim propName As String
        Dim propValue As Integer

        Try
            ' DAO opens the file by path, so strAppFolder combined with strDatabase must name the
            ' same file that strConnectCommand points to; the DDL calls above have already closed
            ' their connections.
            Dim databasePath As String = Path.Combine(strAppFolder, strDatabase)
            dbe = CreateObject("DAO.DBEngine.120")

            db = dbe.OpenDatabase(databasePath) ' Avaa tietokannan

            tbl = db.TableDefs("datasheet") ' Avaa taulu
            fld = tbl.Fields("datafieldnew") ' Avaa kenttä, johon rekisteröidään TextFormat-ominaisuus

            ' Kirjoita Properties-oliot:
            fldType = 3
            propName = "TextFormat"
            propValue = 1
            ' Reading a property that does not exist throws, so the Catch creates and appends it.
            ' When the property already exists, its value is simply overwritten, which lets a
            ' second run succeed.
            Try
                fld.Properties(propName).Value = propValue
            Catch
                fld.Properties.Append(fld.CreateProperty(propName, fldType, propValue))
            End Try

            ' Sulje taulu
            db.Close()
            ' References are released innermost first (field, table, database, engine), after the
            ' database has been closed.
            Marshal.ReleaseComObject(fld)
            Marshal.ReleaseComObject(tbl)
            Marshal.ReleaseComObject(db)
            Marshal.ReleaseComObject(dbe)

        Catch ex As Exception
            ' A DAO failure is only reported to the user; the tables and rows created above stay
            ' in place.
            MsgBox("DAO-asetus epäonnistui: " & ex.Message, vbOKOnly)

        End Try

    End Sub

    ''' <summary>
    ''' Fills RTF_Hash for every datasheet row where it is NULL. Phase one reads all such rows and
    ''' computes their hashes into a list; phase two updates them one by one. The reader must be
    ''' closed before the updates because the same connection cannot run another command while a
    ''' reader is open on it.
    ''' </summary>
    Public Sub InitializeHashes(ByVal connectionString As String)
        Using connection = CreateConnection(connectionString)
            Try

                Cursor.Current = Cursors.WaitCursor ' Näytä hiljaisuus käyttäjälle
                connection.Open()

                ' Key = id, Value = Hash
                ' HUOM: Lisäsin saved-kentän SELECT-lauseeseen, tarvitsemme sitä!
                Dim command = connection.CreateCommand()
                command.CommandText = "SELECT ID, datafieldnew, haku, saved FROM Datasheet WHERE RTF_Hash IS NULL"
                ' The 600-second timeout applies only to this SELECT; the update commands below
                ' keep the provider's default timeout.
                command.CommandTimeout = 600 ' Suurempi aikakatkaisu suurille tietokannoille

                Dim updates As New List(Of KeyValuePair(Of Integer, String))

                ' Vaihe 1: Lukee data ja laskentahashit muistiin
                Using reader = command.ExecuteReader()
                    While reader.Read
                        Dim id As Integer = Convert.ToInt32(reader("ID")) ' Muunnetaan turvallisesti

                        ' -- Kentän luku (datafieldnew) turvallisesti --
                        Dim rtfContent As String = ""
                        ' Ordinal 1 is datafieldnew in the SELECT list, so this checks the same
                        ' column that is read by name on the next line.
                        If Not reader.IsDBNull(1) Then
                            Dim contentBytes = DirectCast(reader("datafieldnew"), Byte())
                            ' Guesses the encoding from the second byte. UTF-16 little-endian text
                            ' starting with an ASCII character has 0 there ('{' is stored as 7B
                            ' 00), so it is decoded as Unicode; anything else uses
                            ' Encoding.Default. A one-byte value always takes the Encoding.Default
                            ' path.
                            If contentBytes.Length > 1 AndAlso contentBytes(1) = 0 Then
                                rtfContent = Encoding.Unicode.GetString(contentBytes)
                            Else
                                rtfContent = Encoding.Default.GetString(contentBytes)
                            End If
                        End If

                        ' -- Haku ja Aikaleima --
                        ' Haku: käytetään nullia tyhjänä
                        Dim keywords As String = If(reader("haku") Is DBNull.Value, "", reader("haku").ToString())
                        ' Aikaleima: fallback jos tyhjä, muuten käytä TIETOKANNASTA tullutta (ei Now)
                        Dim savedTime As DateTime = If(reader("saved") Is DBNull.Value, DateTime.Now, Convert.ToDateTime(reader("saved")))

                        ' -- Hash Generointi --
                        Dim prepared = PrepareDataForHashing(rtfContent, keywords, savedTime)
                        ' The hash input is the canonical string from PrepareDataForHashing, so
                        ' the same content, keywords and timestamp always yield the same
                        ' 32-character value.
                        Dim newHash = GenerateMD5Hash(prepared)

                        updates.Add(New KeyValuePair(Of Integer, String)(id, newHash))
                    End While
                End Using ' Reader suljettu

                ' Vaihe 2: Päivitykset
                If updates.Count > 0 Then
                    ' Detects SqlClient by the connection's type name. SqlClient binds named @
                    ' parameters, while OleDb binds them by position.
                    Dim isSql = connection.GetType().Name.Contains("SqlConnection")
                    Dim paramPrefix = If(isSql, "@", "?")
                    Dim updateSql = $"UPDATE Datasheet SET RTF_Hash = {paramPrefix}hash WHERE ID = {paramPrefix}id"

                    ' The updates are not wrapped in a transaction. If one fails, earlier rows
                    ' keep their hash, and because the SELECT picks only rows where RTF_Hash IS
                    ' NULL, a rerun processes just the remainder.
                    For Each kvp In updates
                        ' Luodaan UUSI komento jokaiselle päivitykselle
                        Using updateCmd = connection.CreateCommand()
                            updateCmd.CommandText = updateSql

                            Dim pHash = updateCmd.CreateParameter()
                            ' With OleDb the names p1 and p2 are not matched to the markers;
                            ' values bind in the order they are added, so hash must be added
                            ' before id to follow the SET ... WHERE order.
                            pHash.ParameterName = If(isSql, "@hash", "p1")
                            pHash.Value = kvp.Value
                            updateCmd.Parameters.Add(pHash)

                            Dim pId = updateCmd.CreateParameter()
                            pId.ParameterName = If(isSql, "@id", "p2")
                            pId.Value = kvp.Key
                            updateCmd.Parameters.Add(pId)

                            updateCmd.ExecuteNonQuery()
                        End Using ' UpdateCmd suljettu JOKAISEN kierroksen jälkeen
                    Next
                    MsgBox($"Käsitelty {updates.Count} riviä.", MsgBoxStyle.Information)

                Else
                    MsgBox("Ei alustettavia rivejä.", MsgBoxStyle.Information)
                End If

            Catch ex As Exception
                MsgBox("Virhe hash-alustuksessa: " & ex.Message, MsgBoxStyle.Critical)
            Finally
                ' Restoring the cursor in Finally keeps an exception from leaving the wait cursor
                ' showing.
                Cursor.Current = Cursors.Default
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Builds the canonical hash input as timestamp|keywords|text. Nothing becomes "" and
    ''' surrounding whitespace is trimmed, so "  abc " and "abc" hash alike. The timestamp is 14
    ''' digits on a 24-hour clock with no separators, so seconds count but milliseconds do not.
    ''' </summary>
    Public Function PrepareDataForHashing(rtfData As String, keywords As String, savedTimestamp As DateTime) As String
        Dim cleanRtf As String = If(rtfData, "").Trim()
        Dim cleanKeywords As String = If(keywords, "").Trim()
        Dim timeStr As String = savedTimestamp.ToString("yyyyMMddHHmmss")

        ' Järjestys: AIKA + HAKU + TEKSTI
        Return timeStr & "|" & cleanKeywords & "|" & cleanRtf
    End Function

    ''' <summary>
    ''' Returns "" for Nothing or empty input instead of hashing an empty string. Otherwise it
    ''' produces the same 32 lowercase hex characters as GenerateMD5Hash, which fits the char(32)
    ''' RTF_Hash column.
    ''' </summary>
    Public Function GetRTFHash(ByVal rtfText As String) As String
        ' Tarkistetaan, onko tekstikenttä tyhjä tai null
        If String.IsNullOrEmpty(rtfText) Then
            Return String.Empty
        End If

        ' Lasketaan MD5-allekirjoitus
        Using hasher As MD5 = MD5.Create()
            Dim inputBytes As Byte() = Encoding.UTF8.GetBytes(rtfText)
            Dim hashBytes As Byte() = hasher.ComputeHash(inputBytes)

            ' Muutetaan tavut merkkijonoksi
            Dim sb As New StringBuilder()
            For i As Integer = 0 To hashBytes.Length - 1
                ' "x2" writes each byte as two lowercase hex digits, so MD5's 16 bytes become
                ' exactly 32 characters.
                sb.Append(hashBytes(i).ToString("x2"))
            Next

            Return sb.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Unlike GetRTFHash, this also hashes empty input, giving the fixed MD5 of zero bytes. Nothing
    ''' input makes Encoding.UTF8.GetBytes throw ArgumentNullException.
    ''' </summary>
    Public Function GenerateMD5Hash(ByVal input As String) As String
        Using hasher As MD5 = MD5.Create()
            Dim inputBytes As Byte() = Encoding.UTF8.GetBytes(input)
            Dim hashBytes As Byte() = hasher.ComputeHash(inputBytes)
            Dim sb As New StringBuilder()
            For i As Integer = 0 To hashBytes.Length - 1
                sb.Append(hashBytes(i).ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Compacts and repairs an Access file through DAO into temp_db.accdb in the same folder, then
    ''' swaps the result in; the database must not be open elsewhere. Any exception before the
    ''' delete leaves the original untouched, and the catch then removes the temp copy, ignoring
    ''' errors from that cleanup.
    ''' </summary>
    Public Sub KorjaaAccessTietokanta(alkuperainenPolku As String)
        Dim dbEngine As Object = Nothing
        Dim tempPolku As String = Path.Combine(Path.GetDirectoryName(alkuperainenPolku), "temp_db.accdb")

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Luodaan Microsoft Access DAO DBEngine.120 -objekti
            dbEngine = CreateObject("DAO.DBEngine.120")

            ' Execution reaches the delete below only if CompactDatabase returns without error, so
            ' a failed compaction never removes the source.
            dbEngine.CompactDatabase(alkuperainenPolku, tempPolku)

            ' Jos pakkaus onnistui, vaihdetaan varsinaiset tiedostot
            If File.Exists(alkuperainenPolku) Then
                File.Delete(alkuperainenPolku)
            End If

            ' Siirretään pakattu tiedosto alkuperäisen paikalle
            File.Move(tempPolku, alkuperainenPolku)

            MessageBox.Show("Tietokannan tiivistys ja korjaus suoritettu onnistuneesti!", "Valmis", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Virhe
            MessageBox.Show("Tietokannan korjaus epäonnistui." & vbCrLf & vbCrLf & "Syy: " & ex.Message, "Virhe", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            ' Koitetaan poistaa rikkinäinen temp-tiedosto jos se jäi jalkoihin
            If File.Exists(tempPolku) Then
                Try
                    File.Delete(tempPolku)
                Catch
                End Try
            End If
        Finally
            ' VAPAUTETAAN OBJEKTI MUISTISTA TAI LUKITUKSISTA
            If dbEngine IsNot Nothing Then
                ' Releasing the DAO engine in Finally drops its COM reference on every path,
                ' whether compaction succeeded or not.
                Marshal.ReleaseComObject(dbEngine)
                dbEngine = Nothing
            End If
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Creates each table empty and adds columns one statement at a time, each through
    ''' UpdateWithSQL on its own connection, with failures logged and skipped. qsos here gets an Id
    ''' AUTOINCREMENT column but no primary key or unique index, so repeated contacts are stored as
    ''' separate rows.
    ''' </summary>
    Public Sub SubCreateDORTELINDatabase()
        ' Taulu: qsos
        UpdateWithSQL("CREATE TABLE qsos", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN Id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qDate DateTime", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qCallsign Text(255) NOT NULL", False)
        ' Access table names are not case-sensitive, so Qsos here alters the same qsos table.
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qLogKey Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qSent Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qReceived Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qParkToPark Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMode Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qBand Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qOwnReference Text(255)", False)

        ' Taulu: Xparameters
        UpdateWithSQL("CREATE TABLE xparameters", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parCallsign Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parName Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parReference Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parAddress Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parEmail Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parMode Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parBand Text(255)", False)

    End Sub


    ''' <summary>
    ''' Uses the same incremental DDL, this time with keys. members allows one row per Callsign,
    ''' Pref and Suff combination through a unique index. qsos is keyed on qCallsign, qMode and
    ''' qBand, so the database rejects a second contact with the same callsign on the same mode and
    ''' band.
    ''' </summary>
    Public Sub SubCreateNavalLoggerDatabase()
        ' Taulu: members
        UpdateWithSQL("CREATE TABLE members", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Id AUTOINCREMENT CONSTRAINT PK_members PRIMARY KEY", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Callsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Reference Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Name Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Pref Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Suff Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Status Text(255)", False)
        UpdateWithSQL("CREATE UNIQUE INDEX PrmaryKey ON members (Callsign, Pref, Suff)", False)

        ' Taulu: Preferences
        UpdateWithSQL("CREATE TABLE preferences", False)
        ' Access date literals are written between # signs; this default applies to rows inserted
        ' without a value.
        UpdateWithSQL("ALTER TABLE preferences ADD COLUMN membersupdated DateTime DEFAULT #1900-01-01#", False)

        ' Taulu: qsos
        UpdateWithSQL("CREATE TABLE qsos", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN Id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qDate DateTime", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qCallsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qLogKey Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qSent Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qReceived Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMsgIn Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qPoints Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qDupe Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMode Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qBand Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMsgOut Text(255)", False)
        ' The composite key is added only after all its columns exist; if any of those column
        ' steps failed, this statement fails as well.
        UpdateWithSQL("ALTER TABLE qsos ADD CONSTRAINT PK_qsos PRIMARY KEY (qCallsign, qMode, qBand)", False)

        ' Taulu: Xparameters
        UpdateWithSQL("CREATE TABLE xparameters", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parCallsign Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parName Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parMemberNro Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parClass Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parOperators Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parAddress Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parSingleClub Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parLatestMsgOut Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parEmail Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parMode Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parBand Text(255)", False)

    End Sub

    ''' <summary>
    ''' Listener variant in which qsos holds two callsigns per row. Its key (qCallsign1, qCallsign2,
    ''' qMode, qBand) allows one row per station pair on each mode and band. qBand is NOT NULL here,
    ''' unlike in SubCreateNavalLoggerDatabase.
    ''' </summary>
    Public Sub subCreateNavalLoggerDatabaseSWL()
        ' Taulu: members
        UpdateWithSQL("CREATE TABLE members", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Id AUTOINCREMENT CONSTRAINT PK_members PRIMARY KEY", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Callsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Reference Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Name Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Pref Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Suff Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Status Text(255)", False)
        UpdateWithSQL("CREATE UNIQUE INDEX PrmaryKey ON members (Callsign, Pref, Suff)", False)

        ' Taulu: Preferences
        UpdateWithSQL("CREATE TABLE preferences", False)
        UpdateWithSQL("ALTER TABLE preferences ADD COLUMN membersupdated DateTime DEFAULT #1900-01-01#", False)

        ' Taulu: qsos
        UpdateWithSQL("CREATE TABLE qsos", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN Id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qDate DateTime", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qCallsign1 Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qCallsign2 Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qLogKey Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qReport1 Text(255)", False) ' Lähetetty RST
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qReport2 Text(255)", False) ' Vastaanotettu RST
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMsg1 Text(255)", False) ' CQ-viesti, NAVY jne
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qPoints Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qDupe Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMode Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qBand Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE qsos ADD COLUMN qMsg2 Text(255)", False)
        UpdateWithSQL("ALTER TABLE qsos ADD CONSTRAINT PK_qsos PRIMARY KEY (qCallsign1, qCallsign2, qMode, qBand)", False)

        ' Taulu: Xparameters
        UpdateWithSQL("CREATE TABLE xparameters", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parCallsign Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parName Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parMemberNro Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parClass Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parOperators Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parAddress Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parSingleClub Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parLatestMsgOut Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parEmail Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parMode Text(255)", False)
        UpdateWithSQL("ALTER TABLE xparameters ADD COLUMN parBand Text(255)", False)

    End Sub

    ''' <summary>
    ''' Builds six tables: Clubs keyed on Id, Fonts with no key, Logs keyed on lCallsign, members
    ''' with a unique index, preferences, and Qsos with a six-column unique index.
    ''' </summary>
    Public Sub subCreateBELSATRODatabase()
        ' Taulu: Clubs
        UpdateWithSQL("CREATE TABLE Clubs", False)
        UpdateWithSQL("ALTER TABLE Clubs ADD COLUMN Id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE Clubs ADD COLUMN Callsign Text(255)", False)
        UpdateWithSQL("ALTER TABLE Clubs ADD COLUMN Name Text(255)", False)
        UpdateWithSQL("ALTER TABLE Clubs ADD COLUMN Reference Text(255)", False)
        UpdateWithSQL("ALTER TABLE Clubs ADD CONSTRAINT PK_Clubs PRIMARY KEY (Id)", False)

        ' Taulu: Fonts
        UpdateWithSQL("CREATE TABLE Fonts", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN IndexName Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN FontName Text(255)", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN FontSize Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN Bold Bit NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN Italic Bit NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN Color Text(255)", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN x Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN y Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN Enable Bit NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Fonts ADD COLUMN ContestName Text(255)", False)

        ' Taulu: Logs
        UpdateWithSQL("CREATE TABLE Logs", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lContest Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lCallsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lOperator Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lBand Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lMode Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lPower Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lAssisted Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lOperators Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lName Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lEmail Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lFilename Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lScoreTotal Integer", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lMultiplayers Integer", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lPoints Integer", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lQsos Integer", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lHandAdded Bit NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lMember Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lOpmode Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lOpBand Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lClass Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lDuplicates Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lAddress Text(255)", False)
        ' savetime takes the insert time from Now() whenever a row is added without a value.
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN savetime DateTime NOT NULL DEFAULT Now()", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lEL Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN l1Points Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN l10points Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lreference Text(255)", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lposition Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN EmailSent Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Logs ADD COLUMN lCheckLog Integer NOT NULL DEFAULT 0", False)
        ' lCallsign alone is the key, so the table holds at most one log per callsign regardless
        ' of lContest.
        UpdateWithSQL("ALTER TABLE Logs ADD CONSTRAINT PK_Logs PRIMARY KEY (lCallsign)", False)

        ' Taulu: members
        UpdateWithSQL("CREATE TABLE members", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Id AUTOINCREMENT CONSTRAINT PK_members PRIMARY KEY", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Callsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Reference Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Name Text(255)", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Pref Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Suff Integer NOT NULL DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE members ADD COLUMN Status Text(255)", False)
        UpdateWithSQL("CREATE UNIQUE INDEX PrimaryKey ON members (Callsign, Pref, Suff)", False)

        ' Taulu: Preferences
        UpdateWithSQL("CREATE TABLE preferences", False)
        UpdateWithSQL("ALTER TABLE preferences ADD COLUMN membersupdated DateTime DEFAULT #1900-01-01#", False)

        ' Taulu: Qsos
        UpdateWithSQL("CREATE TABLE Qsos", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN Id AUTOINCREMENT", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qStation Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qLogKey Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qWdate Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qDate DateTime", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qUtc Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qCallsign Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qMessageIn Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qMessageOut Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qRvd Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qSnd Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qBand Integer NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qMode Text(255) NOT NULL", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qDupe Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qPoint Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qConf Integer DEFAULT 0", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN qInf Text(255)", False)
        UpdateWithSQL("ALTER TABLE Qsos ADD COLUMN savetime DateTime NOT NULL DEFAULT Now()", False)
        ' The unique index includes qDupe, so the same callsign, station, log, band and mode can
        ' be stored twice when their qDupe values differ.
        UpdateWithSQL("CREATE UNIQUE INDEX Inx_Logs ON Qsos (qCallsign, qStation, qLogKey, qBand, qMode, qDupe)", False)
    End Sub



End Module
