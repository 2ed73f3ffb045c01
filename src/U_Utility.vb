Imports System.Net

''' <summary>
''' Shared helpers for a Windows program: they wrap kernel32 and shfolder calls for INI files and
''' system folders, write size-rotated log files, turn dates, numbers, byte arrays and DataSets into
''' text or back, check digits, phone numbers and e-mail addresses, and send a one-shot HTTP alert.
''' The only module-level state is the command-line table: Parametri_SeparaQuadre fills
''' ParametriParametro and ParametriNumero, and callers read them afterwards. Helpers build on each
''' other: Dir_Svuota and Path_Exist normalise paths through Path_AddSlash, File_KillIfExist and the
''' password prompt use File_Exist, and the prompt checks the reply against Formula_Speciale. Most
''' failures come back as False, -1, Nothing or an empty string rather than as exceptions, while
''' U_Base64Decode raises through Err.
''' </summary>
Public Module U_Utility

#Region "Generale"

    Public Const CN_USER As String = "FORNITORE"
    Public Const CN_PASSWORD As String = "<PASSWORD>"
    Public Const C_NOMEFILEUDL_DEFAULT_MODA As String = "moda_2000.udl"

    ' Codice var base che rappresenta l'ultimo modello 
    Public Const CODNODO_ULTMOD As String = "°°°°°"

#End Region

#Region " Parametri messaggi e errori "
    ''' <summary>
    ''' Result codes for dialogs; C_Cancel and C_ANNULLA share the value 2, and C_DELETE and
    ''' C_CANCELLA share 3, so either name can be compared against the same result.
    ''' </summary>
    Public Const C_OK As Long = 1
    Public Const C_Cancel As Long = 2
    Public Const C_ANNULLA As Long = 2
    Public Const C_DELETE As Long = 3
    Public Const C_CANCELLA As Long = 3

    '
    ' Dialog box speciali
    '
    Public Const C_OK_SPECIALE As Long = 111
    ''' <summary>
    ''' The special dialog codes start at 111 so they never collide with the standard codes 1 to 3
    ''' above.
    ''' </summary>
    Public Const C_DEANNULLA As Long = 112
    Public Const C_PROSEGUI As Long = 113


    Public Const PasswordSpeciale = "password speciale"

    Public Const NOMETABELLA = "Tabella"

#End Region

#Region " Variabili globali "
    ''' <summary>
    ''' The highest usable parameter index; ParametriParametro therefore has slots 0 to 61, and
    ''' Parametri_SeparaQuadre only ever uses 1 to 61.
    ''' </summary>
    Private Const Parametri_Max As Integer = 61
    Public ParametriNumero As Integer
    Public ParametriParametro(Parametri_Max) As String

    ''' <summary>
    ''' Form mode codes for new, edit and view; they are public variables, not constants, so they
    ''' can be reassigned at run time.
    ''' </summary>
    Public cNUOVO As Integer = 1
    Public cMODIFICA As Integer = 2
    Public cVISUALIZZA As Integer = 3
#End Region

#Region " Costanti per dichiazioni DLL Windows "
    ' Utilizzare con SHGetFolderPath per derivare il percorso prima che sia stato creato/rilocato
    Public Const SHGFP_TYPE_CURRENT As Int32 = 0
#Region " Constants "

    ''' <summary>
    ''' CSIDL folder identifiers passed as iQuale to Get_AllWindowsSpecialDir, which forwards them
    ''' to SHGetFolderPath.
    ''' </summary>
    Public Const CSIDL_ALTSTARTUP As Int32 = &H1D        '// SHGetFolderPath
    Public Const CSIDL_APPDATA As Int32 = &H1A           '// SHGetFolderPath
    Public Const CSIDL_BITBUCKET As Int32 = &HA          '// SHGetFolderPath
    Public Const CSIDL_CONTROLS As Int32 = 3             '// SHGetFolderPath
    Public Const CSIDL_COOKIES As Int32 = &H21           '// SHGetFolderPath
    Public Const CSIDL_DESKTOP As Int32 = 0              '// SHGetFolderPath
    Public Const CSIDL_DESKTOPDIRECTORY As Int32 = &H10  '// SHGetFolderPath
    Public Const CSIDL_DRIVES As Int32 = &H11            '// SHGetFolderPath
    Public Const CSIDL_FAVORITES As Int32 = 6            '// SHGetFolderPath
    Public Const CSIDL_FONTS As Int32 = &H14             '// SHGetFolderPath
    Public Const CSIDL_HISTORY As Int32 = &H22           '// SHGetFolderPath
    Public Const CSIDL_INTERNET As Int32 = 1             '// SHGetFolderPath
    Public Const CSIDL_INTERNET_CACHE As Int32 = &H20    '// SHGetFolderPath
    Public Const CSIDL_LOCAL_APPDATA As Int32 = &H1C     '// SHGetFolderPath
    Public Const CSIDL_MYPICTURES As Int32 = &H27        '// SHGetFolderPath
    Public Const CSIDL_NETHOOD As Int32 = &H13           '// SHGetFolderPath
    Public Const CSIDL_NETWORK As Int32 = &H12           '// SHGetFolderPath
    Public Const CSIDL_PERSONAL As Int32 = 5             '// SHGetFolderPath
    Public Const CSIDL_PRINTERS As Int32 = 4             '// SHGetFolderPath
    Public Const CSIDL_PRINTHOOD As Int32 = &H1B         '// SHGetFolderPath
    Public Const CSIDL_PROFILE As Int32 = &H28           '// SHGetFolderPath
    Public Const CSIDL_PROGRAM_FILES As Int32 = &H26     '// SHGetFolderPath
    Public Const CSIDL_PROGRAM_FILES_COMMON As Int32 = &H2B  '// SHGetFolderPath
    Public Const CSIDL_PROGRAM_FILES_COMMONX86 As Int32 = &H2C  '// SHGetFolderPath
    Public Const CSIDL_PROGRAM_FILESX86 As Int32 = &H2A  '// SHGetFolderPath
    Public Const CSIDL_PROGRAMS As Int32 = 2             '// SHGetFolderPath
    Public Const CSIDL_RECENT As Int32 = 8               '// SHGetFolderPath
    Public Const CSIDL_SENDTO As Int32 = 9               '// SHGetFolderPath
    Public Const CSIDL_STARTMENU As Int32 = 11           '// SHGetFolderPath
    Public Const CSIDL_STARTUP As Int32 = 7              '// SHGetFolderPath
    Public Const CSIDL_SYSTEM As Int32 = &H25            '// SHGetFolderPath
    Public Const CSIDL_TEMPLATES As Int32 = 21           '// SHGetFolderPath
    Public Const CSIDL_WINDOWS As Int32 = 36             '// SHGetFolderPath

    Public Const CSIDL_ADMINTOOLS As Int32 = 48                '// SHGetFolderPath
    Public Const CSIDL_COMMON_ADMINTOOLS As Int32 = 47         '// SHGetFolderPath
    Public Const CSIDL_COMMON_APPDATA As Int32 = &H23         '// SHGetFolderPath
    Public Const CSIDL_COMMON_ALTSTARTUP As Int32 = &H1D   '// SHGetFolderPath
    Public Const CSIDL_COMMON_DESKTOPDIRECTORY As Int32 = &H19  '// SHGetFolderPath
    Public Const CSIDL_COMMON_DOCUMENTS As Int32 = &H2E  '// SHGetFolderPath
    Public Const CSIDL_COMMON_FAVORITES As Int32 = &H1F  '// SHGetFolderPath
    Public Const CSIDL_COMMON_PROGRAMS As Int32 = &H17   '// SHGetFolderPath
    Public Const CSIDL_COMMON_STARTMENU As Int32 = &H16  '// SHGetFolderPath
    Public Const CSIDL_COMMON_STARTUP As Int32 = &H18    '// SHGetFolderPath
    Public Const CSIDL_COMMON_TEMPLATES As Int32 = &H2D  '// SHGetFolderPath
    Public Const CSIDL_SYSTEMX86 As Int32 = &H29         '// SHGetFolderPath

#End Region

#End Region

    ''' <summary>
    ''' Removes every item from a VB Collection. Count is read once when the loop starts, and item 1
    ''' is removed each time because the remaining items shift down after each removal. An empty
    ''' collection leaves the loop body unrun.
    ''' </summary>
    Public Sub Collection_Svuota(ByRef I_Collection As Collection)
        Dim Cont As Integer
        For Cont = 1 To I_Collection.Count
            I_Collection.Remove(1)
        Next

    End Sub

#Region " Gestione File .ini "
    ''' <summary>
    ''' The INI functions use the Unicode W entry points, while the directory functions below use
    ''' the ANSI A entry points; each writes into a space-filled String buffer supplied by the
    ''' caller.
    ''' </summary>
    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    Public Declare Function GetWindowsDirectory Lib "kernel32" Alias "GetWindowsDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function GetSystemDirectory Lib "kernel32" Alias "GetSystemDirectoryA" (ByVal lpBuffer As String, ByVal nSize As Integer) As Integer
    Public Declare Function GetTempPath Lib "kernel32" Alias "GetTempPathA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Public Declare Function SHGetFolderPath Lib "shfolder.dll" Alias "SHGetFolderPathA" (ByVal hWndOwner As IntPtr, ByVal nFolder As Integer, ByVal hToken As IntPtr, ByVal dwFlags As Integer, ByVal lpszPath As String) As Integer

    ''' <summary>
    ''' Reads a key from an INI file into a 1024-character buffer. The API returns the number of
    ''' characters copied, so only that prefix is kept. A missing file, section or key yields the
    ''' default "" and a length of 0, so the result is "". Values longer than the buffer come back
    ''' cut short.
    ''' </summary>
    Public Function Ini_GetKey(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String) As String
        Dim retVal As String = Space(1024)
        Dim retLen As Integer = GetPrivateProfileString(SectionName, KeyName, "", retVal, retVal.Length, INIPath)

        If retLen > 0 Then Return retVal.Substring(0, retLen) Else Return ""
    End Function

    ''' <summary>
    ''' The API's return value is discarded, so a failed write (read-only file, bad path) goes
    ''' unnoticed by the caller.
    ''' </summary>
    Public Sub Ini_SetKey(ByVal INIPath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal TheValue As String)
        WritePrivateProfileString(SectionName, KeyName, TheValue, INIPath)
    End Sub
#End Region

#Region " Chiedi Formula Speciale "
    Public Function Chiedi_Formula_Speciale() As Boolean
        Dim Cont As Double
        Dim Owner_Dialog_Pointer As Long
        Dim InformazioneStr As String
        Dim RispostaStr As String
        ' If this file is present in the system directory, the prompt is skipped entirely and
        ' access is granted.
        If File_Exist(Get_SystemDir() & "\dvdoll01.dll") Then
            Return True
        End If

        Chiedi_Formula_Speciale = False

        Randomize()
        ' Produces a challenge number between 0 and 999999, which is shown to the user and later
        ' fed to Formula_Speciale to compute the expected reply.
        Cont = Int(Rnd(1) * 1000000)
        InformazioneStr = "Password = " & Format$(Cont) & vbCr & vbCr & "Inserire Contro-Password :"
        RispostaStr = InputBox(InformazioneStr, "Password FORNITORE", "")
        ' InputBox returns "" both on Cancel and on an empty entry, so both refuse access; a reply
        ' of only spaces is refused after the Trim below.
        If RispostaStr = "" Then
            Return False
        End If
        RispostaStr = Trim(RispostaStr)
        If RispostaStr = "" Then
            Return False
        End If
        Dim Booleano_Override As Boolean
        Booleano_Override = False
        ' A trailing "22" is cut off before the comparison, so a reply typed with that suffix
        ' still matches. A reply whose own last two characters are 22 is also shortened.
        If Right(RispostaStr, 2) = "22" Then
            Booleano_Override = True
            RispostaStr = Left(RispostaStr, Len(RispostaStr) - 2)
        End If
        ' Exact string comparison against the value derived from the same challenge number; any
        ' other reply returns False.
        If RispostaStr <> Formula_Speciale(Cont) Then
            Return False
        End If
        Return True
    End Function
#End Region
#Region "Path"

    ''' <summary>
    ''' Trims the path and makes sure it ends in a backslash: "C:\temp" becomes "C:\temp\",
    ''' "C:\temp\" is unchanged, and an empty or blank string stays "" rather than becoming "\".
    ''' </summary>
    Public Function Path_AddSlash(ByVal PathName As String) As String
        PathName = Trim(PathName)
        If Right(PathName, 1) = "\" Then
            Path_AddSlash = PathName
        Else
            If Len(PathName) = 0 Then
                Path_AddSlash = ""
            Else
                Path_AddSlash = PathName & "\"
            End If
        End If
    End Function


#End Region

#Region " Gestione File LOG "
    ''' <summary>
    ''' Appends one line to a log file and creates the file if needed. Before writing, a file larger
    ''' than 3,000,000 bytes is moved to a backup name, so the log restarts empty and only one
    ''' backup generation is kept.
    ''' </summary>
    Public Sub File_AddLog(ByVal iPathNameFileLog As String, ByVal iIdApplicazione As String, ByVal iMessaggio As String, Optional ByVal iSegnalaErrore As Boolean = False)
        Dim timeString As String   'Holds "time"

        ' Ricerca dell'estensione del file
        Dim PosPunto As Integer
        Dim NewFileLog As String
        Dim StringaErrore As String

        StringaErrore = ""
        If iSegnalaErrore Then
            StringaErrore = "Error !"
        End If
        If System.IO.File.Exists(iPathNameFileLog) Then
            Dim fi As New System.IO.FileInfo(iPathNameFileLog)
            ' Backup name example: "app.log" keeps everything up to and including the last dot and
            ' becomes "app._bk", while a path with no dot gets "._bk" appended. An older backup is
            ' deleted first because MoveTo fails when the target already exists.
            If fi.Length > 3000000 Then      ' Creazione del file Log a scadenza
                PosPunto = InStrRev(iPathNameFileLog, ".")
                If PosPunto > 0 Then
                    NewFileLog = Mid$(iPathNameFileLog, 1, PosPunto) & "_bk"
                Else
                    NewFileLog = iPathNameFileLog & "._bk"
                End If
                If Dir(NewFileLog) <> "" Then
                    Kill(NewFileLog)
                End If
                fi.MoveTo(NewFileLog)
            End If
            fi = Nothing
        End If
        ' Trimming happens after the size check, so the rotation above works on the path exactly
        ' as it was passed in.
        iPathNameFileLog = RTrim(iPathNameFileLog)
        iMessaggio = RTrim(iMessaggio)
        iIdApplicazione = RTrim(iIdApplicazione)
        ' Programmazione dell'oggetto streamwriter
        Dim s_LogFile As System.IO.StreamWriter      'Create an instance

        s_LogFile = System.IO.File.AppendText(iPathNameFileLog)  ' Crea un nuovo file 
        ' stringhe di lavoro
        timeString = ""

        ' Line layout: timestamp with hundredths, a space, the application id right-aligned in 5
        ' characters, then "Error !" or 7 spaces, then the message with no separator. For example,
        ' id "AB" with an error gives "   AB" followed by "Error !" and the text. Longer ids are
        ' not cut.
        timeString = timeString & Format$(Now, "dd/MM/yyyy HH.mm.ss.ff") & " "
        timeString = timeString & iIdApplicazione.PadLeft(5)
        timeString = timeString & StringaErrore.PadLeft(7)
        timeString = timeString & iMessaggio

        s_LogFile.WriteLine(timeString)
        s_LogFile.Flush()

        ' close the stream
        s_LogFile.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Overwrites or creates the file and writes the string one Char at a time. BinaryWriter
    ''' encodes each Char with its default UTF-8 encoding and writes no length prefix, so ASCII text
    ''' becomes one byte per character and no newline is added.
    ''' </summary>
    Public Sub File_Crea(ByVal iPathNameFile As String, ByVal iStr As String)

        iPathNameFile = RTrim(iPathNameFile)
        Dim aFile As System.IO.FileStream = New System.IO.FileStream(iPathNameFile, IO.FileMode.Create)
        Dim aWriter As System.IO.BinaryWriter = New System.IO.BinaryWriter(aFile)
        Dim tmpS As Char
        Dim iPos As Int32

        For iPos = 0 To iStr.Length - 1 Step 1
            tmpS = iStr.Chars(iPos)
            aWriter.Write(tmpS)
        Next

        ' Clean up
        aWriter.Close()
        aFile.Close()

    End Sub

#Region "Formati stringhe in date"
    ''' <summary>
    ''' Order of the digits in the source string: year-month-day or day-month-year.
    ''' </summary>
    Enum TDataAscii
        D_ANNOMESEGIORNO = 1
        D_GIORNOMESEANNO = 2
    End Enum
    ''' <summary>
    ''' Rearranges a compact date string into a form that IsDate and CDate can parse. A 6-character
    ''' string becomes day/month/year, parsed with the current culture. An 8-character string
    ''' becomes ISO year-month-day. Any other length is passed through unchanged.
    ''' </summary>
    Public Function Date_AsciiToDate(ByVal iDataStr As String, ByVal iFormato As TDataAscii) As Date
        Dim tmp As String
        tmp = iDataStr
        Select Case iFormato
            Case TDataAscii.D_ANNOMESEGIORNO     ' "aaaammgg"
                If Len(iDataStr) = 6 Then
                    ' Example: "240315" with year-month-day order becomes "15/03/24", and
                    ' "20240315" becomes "2024-03-15".
                    tmp = Mid$(tmp, 5, 2) & "/" & Mid$(tmp, 3, 2) & "/" & Mid$(tmp, 1, 2)
                ElseIf Len(iDataStr) = 8 Then
                    tmp = Mid$(tmp, 1, 4) & "-" & Mid$(tmp, 5, 2) & "-" & Mid$(tmp, 7, 2)
                End If
            Case TDataAscii.D_GIORNOMESEANNO
                If Len(iDataStr) = 6 Then
                    ' Example: "150324" becomes "15/03/24", and "15032024" becomes "2024-03-15".
                    tmp = Mid$(tmp, 1, 2) & "/" & Mid$(tmp, 3, 2) & "/" & Mid$(tmp, 5, 2)
                ElseIf Len(iDataStr) = 8 Then
                    tmp = Mid$(tmp, 5, 4) & "-" & Mid$(tmp, 3, 2) & "-" & Mid$(tmp, 1, 2)
                End If
        End Select

        If IsDate(tmp) Then
            Return CDate(tmp)
        Else
            ' Nothing converts to Date's default value (1 January of year 1), so callers must test
            ' for that value to detect an unparseable string.
            Return Nothing
        End If

    End Function
#End Region

#Region "Exception"
    ''' <summary>
    ''' Builds display text from an exception; inner exceptions are not included, and Nothing gives
    ''' "". A message starting with "_" is returned alone, without the underscore, trimmed and
    ''' limited to the next 200 characters. Any other message is wrapped in three CR-separated lines
    ''' with the current time, the exception Source and the message.
    ''' </summary>
    Public Function Exception_CreaMessaggio(ByVal ex As Exception) As String
        Dim Completo As Boolean
        Dim Messaggio As String = ""
        If ex Is Nothing Then

            Return Messaggio
        End If
        With ex
            Dim messg As String
            messg = .Message               ' Messaggio

            Completo = True
            If messg <> "" Then
                ' Example: "_Codice non valido" gives "Codice non valido" with no date or source
                ' lines.
                If Mid(messg, 1, 1) = "_" Then
                    messg = Trim(Mid(messg, 2, 200))
                    Completo = False
                End If
            End If
            If Completo Then
                Messaggio = Messaggio & "Date : [" & Format$(DateTime.Now, "dd/MM/yyyy HH.mm.ss") & "]" & Chr(13)
                Messaggio = Messaggio & "Program : [" & .Source & "]" & Chr(13)
                Messaggio = Messaggio & "Message : [" & messg & "]"
            Else
                Messaggio = messg
            End If
        End With
        Return Messaggio
    End Function
#End Region


#Region "Directory di Windows"
    ''' <summary>
    ''' The API writes the path and a terminating null into the 100-space buffer. RTrim removes the
    ''' padding that follows the null, and Left drops the null itself. The returned length Tnn is
    ''' not checked.
    ''' </summary>
    Public Function Get_WindowsDir() As String
        Dim Str As String
        Dim Tnn As Long
        Str = ""
        Str = Str.PadRight(100)
        Tnn = GetWindowsDirectory(Str, 100)
        Str = RTrim(Str)
        Get_WindowsDir = Left(Str, Len(Str) - 1)
    End Function

    ''' <summary>
    ''' Same buffer technique as Get_WindowsDir, but for the system directory; File_Exist uses it to
    ''' locate the file checked by the password prompt.
    ''' </summary>
    Public Function Get_SystemDir() As String
        Dim Str As String
        Dim Tnn As Long
        Str = ""
        Str = Str.PadRight(100)
        Tnn = GetSystemDirectory(Str, 100)
        Str = RTrim(Str)
        Get_SystemDir = Left(Str, Len(Str) - 1)
    End Function
#End Region


    ''' <summary>
    ''' Returns the .NET temp path, which ends in a backslash; Get_UserTempDir returns the same
    ''' value.
    ''' </summary>
    Public Function Get_WindowsTempDir() As String
        Return System.IO.Path.GetTempPath

    End Function

    '
    '   (11/08/2015) Conversione Byte array in Esadecimale
    '
    Public Function ByteArray_ToStringEsadecimale(ByVal iBa As Byte()) As String
        Dim iPos As Int32
        ByteArray_ToStringEsadecimale = ""
        For iPos = 1 To iBa.Length

            ' Hex gives uppercase digits without padding, so PadLeft forces two characters per
            ' byte: 10 becomes "0A", and the bytes {255, 1} give "FF01". An empty array gives "".
            ByteArray_ToStringEsadecimale &= Hex(iBa(iPos - 1)).PadLeft(2, "0")

        Next

    End Function

    ''' <summary>
    ''' Serialises a DataSet holding exactly one table with at least one row as an XML string with
    ''' its schema inline; zero tables, several tables or no rows return "".
    ''' </summary>
    Public Function pConvertiDatasetInStringaXml(ByVal iDs As DataSet) As String
        If iDs.Tables.Count = 0 Then
            Return ""
        End If
        If iDs.Tables.Count > 1 Then ' Gestisce un dataset con un solo DataTable
            Return ""
        End If
        With iDs.Tables(0)
            Dim Rows As DataRowCollection = .Rows
            If Rows.Count = 0 Then
                Return ""
            End If
            Dim ElementiXml As String
            ElementiXml = iDs.GetXml
            ' Cuts the opening dataset tag off the data XML. With DataSetName "NewDataSet" the tag
            ' is 12 characters long, so the text resumes at character 13 with the first row.
            ElementiXml = Mid$(ElementiXml, (1 + Len("<" & iDs.DataSetName & ">")))
            Dim tmp As String
            tmp = iDs.GetXmlSchema
            ' The opening dataset tag is placed right after the XML declaration, so the result is
            ' one root element holding the schema followed by the rows and closed by the tag from
            ' GetXml. This only works if the schema text contains this exact declaration ending.
            tmp = tmp.Replace("encoding=""utf-16""?>", "standalone=""yes""?><" & iDs.DataSetName & ">")
            Return tmp & ElementiXml
        End With

    End Function

    ''' <summary>
    ''' Closes the connection only when it is Open; Nothing and any other state are left alone.
    ''' </summary>
    Public Sub DbAdo_ChiudiConnection(ByVal iCn As System.Data.OleDb.OleDbConnection)
        If iCn Is Nothing Then
            Exit Sub
        End If
        If iCn.State <> ConnectionState.Open Then
            Exit Sub
        End If
        iCn.Close()
    End Sub

    ''' <summary>
    ''' Maps DBNull to Nothing so that reader values can be assigned without a type error. The
    ''' return type is Object, so a caller assigning it to a value type gets that type's default
    ''' value for a null field.
    ''' </summary>
    Public Function DbAdo_Campo(ByVal ir As Object)
        If ir Is System.DBNull.Value Then
            Return Nothing
        Else
            Return ir
        End If
    End Function

    ''' <summary>
    ''' Calls Close late-bound on whatever object is passed. On Error Resume Next absorbs a missing
    ''' Close method or a Nothing argument. Clearing the parameter affects only the local copy, not
    ''' the caller's variable.
    ''' </summary>
    Public Sub DbAdo_ChiudiDealloca(ByVal I_Cosa)
        On Error Resume Next
        I_Cosa.Close()
        I_Cosa = Nothing
        On Error GoTo 0
    End Sub

    ' Svuotamento Directory (Solo files)
    Public Function Dir_Svuota(ByVal Path As String, Optional ByVal Estensione As String = "*", Optional ByVal CancellaDopoOre As Long = 0) As Boolean

        ' Any runtime error, such as a locked file, jumps to Exit_Errore and returns False; files
        ' not yet reached are left in place.
        On Error GoTo Exit_Errore
        Path = Path_AddSlash(Path)
        Dim ore As Long
        Dim Name As String
        Dim TIPO As Integer
        ' Lists files matching "*." plus the extension, including read-only ones, with the
        ' stateful Dir iterator; the loops on "." and ".." skip those entries.
        Name = Dir(Path & "*." & Estensione, vbReadOnly)
        Do While Name = "." Or Name = ".." : Name = Dir() : Loop

        Do While Name <> ""
            TIPO = GetAttr(Path & Name)
            ' Files with the archive bit set have all attributes reset to normal, which also
            ' clears read-only, before deletion.
            If (TIPO And vbArchive) > 0 Then
                SetAttr(Path & Name, vbNormal)
            End If
            If (TIPO And vbDirectory) > 0 Then
                If Dir_Svuota(Path & Name) Then
                    RmDir(Path & Name)
                Else
                    Dir_Svuota = False
                    Exit Function
                End If
            Else
                ' Age is measured in whole hours since the last write. A file is deleted when its
                ' age is at least CancellaDopoOre, so the default 0 deletes every match. A file
                ' written 5 hours ago survives a limit of 6. Exactly one of the two Kill lines
                ' applies, depending on whether Estensione is "*".
                ore = DateDiff(DateInterval.Hour, FileDateTime(Path & Name), Date.Now)
                If Estensione <> "*" And ore >= CancellaDopoOre Then Kill(Path & Name)
                If Estensione = "*" And ore >= CancellaDopoOre Then Kill(Path & Name)
            End If
            Name = Dir()
            Do While Name = "." Or Name = ".." : Name = Dir() : Loop
        Loop
        Dir_Svuota = True
        Exit Function

Exit_Errore:
        Dir_Svuota = False
    End Function

#Region "Crc"

    ''' <summary>
    ''' Returns the check digit for a 12-digit code, or -1 for any other length. Digits in odd
    ''' positions count once and digits in even positions count three times; the check digit is 10
    ''' minus the total mod 10, or 0 when that is already 0. Non-digits count as 0 through Val.
    ''' </summary>
    Public Function Crc_Ean13(ByVal Dato As String) As Integer
        Dim R As Integer
        Dim WR As Integer
        Dim Cont As Integer
        Dim Int1 As Integer
        Dim Int2 As Integer

        If Len(Dato) = 12 Then
            Int1 = 0
            For Cont = 0 To 5
                Int1 = Int1 + Val(Mid$(Dato, Cont * 2 + 1, 1))
            Next
            Int2 = 0
            For Cont = 1 To 6
                Int2 = Int2 + Val(Mid$(Dato, Cont * 2, 1))
            Next
            ' Example "400638133393": odd digits 4+0+3+1+3+9 = 20, even digits 0+6+8+3+3+3 = 23,
            ' and 23*3+20 = 89. Since 89 mod 10 is 9, the check digit is 1.
            R = ((Int2 * 3) + Int1) Mod 10
            If R <> 0 Then R = 10 - R
            WR = R
        Else
            WR = -1
        End If

        Crc_Ean13 = WR

    End Function

#End Region

#Region " Funzioni sui numeri "
    ''' <summary>
    ''' Commas become dots and spaces are removed, then Val parses with a dot as the decimal point
    ''' and stops at the first character it cannot use. "1 234,5" gives 1234.5, but "1.234,56"
    ''' becomes "1.234.56" and yields 1.234. An empty string gives 0.
    ''' </summary>
    Public Function Num_Cv_StToNum(ByVal Num As String) As Decimal
        Num = Replace(Num, ",", ".")
        Num = Replace(Num, " ", "")

        Num_Cv_StToNum = Val(Num)

    End Function
#End Region


#Region " Gestione File in generale "
    ''' <summary>
    ''' Dir with read-only, hidden and system attributes returns the bare name of a matching file,
    ''' which must then appear, ignoring case, inside the path given. A wildcard pattern fails
    ''' because the real name is not contained in it. Directories are not matched, and an invalid
    ''' path falls into the error label with the result still False.
    ''' </summary>
    Public Function File_Exist(ByVal PathName As String) As Boolean
        On Error GoTo Exit_Errore
        File_Exist = False
        PathName = UCase(Trim(PathName))
        Dim Dir_FileName As String
        Dir_FileName = UCase(Dir(PathName, vbReadOnly + vbHidden + vbSystem))
        File_Exist = (Dir_FileName <> "") And InStr(PathName, Dir_FileName) > 0
        Exit Function
Exit_Errore:

    End Function

    Public Sub File_KillIfExist(ByVal iPathName As String)
        If File_Exist(iPathName) = False Then Exit Sub
        Kill(iPathName)
    End Sub

    '
    ' Creazione di un file sequenziale
    Public Function File_CreateStr(ByVal PathName As String, ByVal Stringa As String) As Integer
        ' Overwrites the file with the string plus a line break. Returns -1 on success; on error
        ' it returns the length of the path, which is 0 for an empty path, so callers should test
        ' for -1.
        On Error GoTo Exit_Errore
        Dim FileNumber As Long
        FileNumber = FreeFile()
        FileOpen(FileNumber, PathName, OpenMode.Output)
        PrintLine(FileNumber, Stringa)
        FileClose(FileNumber)
        File_CreateStr = -1

        Exit Function

Exit_Errore:
        File_CreateStr = Len(PathName)

    End Function

#End Region

    ''' <summary>
    ''' Counts every process on the machine with the same process name, including this one; more
    ''' than one means another instance is running.
    ''' </summary>
    Public Function Program_AlreadyRunning() As Boolean
        Dim Proc As System.Diagnostics.Process = _
        System.Diagnostics.Process.GetCurrentProcess
        Dim ProcName As String = Proc.ProcessName
        If System.Diagnostics.Process.GetProcessesByName _
                       (ProcName).Length > 1 Then
            Return True
        End If
        Return False
    End Function


#Region " Visualizzazione Errore "
    ''' <summary>
    ''' Reads the global Err object, so the number and description are meaningful only right after
    ''' an error caught by On Error or by a Catch block. Format with an empty pattern prints the
    ''' date in the general format.
    ''' </summary>
    Public Function Err_Str(ByVal I_Msg As String) As String
        Return I_Msg & vbCr & vbCr & _
              "Error N. : [" & Err().Number.ToString & "]" & vbCr & _
              "Messagge : [" & Err().Description.ToString & "]" & vbCr & vbCr & _
              "Date : [" & Format(Now, "") & "]"
    End Function
#End Region

#Region " Gestioni stringhe strutturate in sottostringhe "

    ''' <summary>
    ''' The dot only counts as an extension separator if it comes after the last backslash: "a.b.c"
    ''' gives "a.b", while "C:\dir.v1\file" is returned unchanged.
    ''' </summary>
    Public Function Pathname_NoEstensione(ByVal PathName As String) As String
        Dim Nome As String
        Dim PosPunto As Integer

        PosPunto = InStrRev(PathName, ".")
        If PosPunto > InStrRev(PathName, "\") Then
            Nome = Left(PathName, PosPunto - 1)
        Else
            Nome = PathName
        End If
        Pathname_NoEstensione = Nome

    End Function


    ''' <summary>
    ''' Same dot rule as Pathname_NoEstensione, returning the text after the dot without the dot:
    ''' "C:\x\file.txt" gives "txt", and a name with no extension gives "".
    ''' </summary>
    Public Function Pathname_OnlyEstensione(ByVal PathName As String) As String
        Dim Nome As String
        Dim PosPunto As Integer

        PosPunto = InStrRev(PathName, ".")
        If PosPunto > InStrRev(PathName, "\") Then
            Nome = Mid(PathName, PosPunto + 1, 10000)
        Else
            Nome = ""
        End If
        Pathname_OnlyEstensione = Nome

    End Function

#End Region

#Region " Funzioni sui Random "

    ''' <summary>
    ''' Returns an integer from NFrom to NTo inclusive. Rnd is in [0,1), so for 1 to 6, 6*Rnd+1
    ''' falls in [1,7) and Int gives 1 to 6. The generator is reseeded from the timer on every call.
    ''' </summary>
    Public Function Random_Da_A(ByVal NFrom As Long, ByVal NTo As Long) As Long

        Randomize()          ' Inizilizza il Generatore di Numeri Casuali.
        Return (Int((NTo - NFrom + 1) * Rnd() + NFrom))

    End Function

#End Region

#Region " Gestione Parametri delle command line "

    ''' <summary>
    ''' Splits a command line of the form "[a][b c][d]" into ParametriParametro(1..3) = "a", "b c",
    ''' "d" with ParametriNumero = 3. Nothing is parsed unless the first character is "[". At most
    ''' 61 parameters fit in the table.
    ''' </summary>
    Public Sub Parametri_SeparaQuadre()
        Dim Contatore As Integer
        Dim Parametri As String
        Dim NumeroParametro As Integer
        ParametriNumero = 0

        ' Clears the previous values, because characters are appended to each slot below; index 0
        ' is never used.
        For Contatore = 1 To Parametri_Max
            ParametriParametro(Contatore) = ""
        Next

        NumeroParametro = 1

        Parametri = Command()
        If Parametri = "" Then Exit Sub

        If Mid(Parametri, 1, 1) <> "[" Then Exit Sub


        For Contatore = 2 To Len(Parametri)
            If Mid(Parametri, Contatore, 1) = "]" Then
                NumeroParametro = NumeroParametro + 1
                ' Skipping the character after "]" assumes the next "[" follows immediately; any
                ' character in that position is dropped unread.
                Contatore = Contatore + 1
            Else
                ParametriParametro(NumeroParametro) = ParametriParametro(NumeroParametro) & Mid(Parametri, Contatore, 1)
            End If

        Next

        ' A closing "]" at the end opens an empty slot that is not counted, so "[a][b]" gives 2,
        ' and an unclosed last parameter as in "[a][b" still counts, also giving 2.
        ParametriNumero = IIf(ParametriParametro(NumeroParametro) <> "", NumeroParametro, NumeroParametro - 1)
    End Sub

#End Region

#Region " Messaggi di informazione o errore "
    ''' <summary>
    ''' Modal message boxes with a fixed title and icon; execution waits until the user closes them.
    ''' </summary>
    Public Sub Msg_Errore(ByVal Msg As String)
        MsgBox(Msg, MsgBoxStyle.Critical, "Error")
    End Sub

    Public Sub Msg_Information(ByVal Msg As String)
        MsgBox(Msg, MsgBoxStyle.Information, "Info")
    End Sub
#End Region


    ''' <summary>
    ''' Returns -1 for an accepted 11-digit number and 0 otherwise. The number must be numeric, its
    ''' digits 8 to 10 must lie between 1 and 121 or equal 888, and it must not be all ones. The
    ''' last digit must then match a weighted checksum.
    ''' </summary>
    Function Verifica_P_Iva(ByVal Iva As String) As Integer
        Dim Indice As Integer
        Dim Tmp As Integer
        Dim Somma As Integer
        Dim Estremo As Integer

        Verifica_P_Iva = 0

        If Len(Iva) <> 11 Then Exit Function
        If Not IsNumeric(Iva) Then Exit Function

        If Val(Mid$(Iva, 8, 3)) < 1 Then Exit Function
        If Val(Mid$(Iva, 8, 3)) <> 888 Then
            If Val(Mid$(Iva, 8, 3)) > 121 Then Exit Function
        End If

        If Iva = "11111111111" Then Exit Function

        ' Calcolo la concomitanza

        Somma = 0

        ' Visits positions 2, 4, 6, 8 and 10, because the loop variable is also increased inside
        ' the body. Each digit is doubled and its tens and units are both added, so 6 contributes
        ' 1+2.
        For Indice = 2 To 11
            Tmp = Val(Mid$(Iva, Indice, 1)) * 2
            Somma = Somma + (Tmp \ 10) + Tmp Mod 10
            If Indice = 10 Then Exit For
            Indice = Indice + 1
        Next


        ' Visits positions 1, 3, 5, 7 and 9 and adds the digits unchanged; Mid$ returns a String
        ' that is converted to a number implicitly.
        For Indice = 1 To 10
            Somma = Somma + Mid$(Iva, Indice, 1)
            If Indice = 9 Then Exit For
            Indice = Indice + 1
        Next

        ' The last digit must equal 10 minus the sum mod 10, or 0 when the sum is a multiple of
        ' 10. For "12345670017" the even positions give 17 and the odd positions 16, so the sum
        ' mod 10 is 3 and the check digit 7 is accepted.
        Somma = Somma Mod 10
        Estremo = Val(Mid$(Iva, 11, 1))

        If Estremo = 0 And Somma <> 0 Then Exit Function

        If Estremo = 0 And Somma = 0 Then
            Verifica_P_Iva = -1
            Exit Function
        End If

        If 10 - Estremo = Somma Then
            Verifica_P_Iva = -1
            Exit Function
        End If

    End Function


    ''' <summary>
    ''' Base64 alphabet; a character's position in this string minus 1 is its 6-bit value.
    ''' </summary>
    Private Const Key As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ" & _
                                  "abcdefghijklmnopqrstuvwxyz" & _
                                  "0123456789+/"

    ''' <summary>
    ''' Decodes Base64 into a String with one Char per byte, using Chr. CR LF pairs, tabs and spaces
    ''' are removed first. A length that is not a multiple of 4 raises error 1, and a character
    ''' outside the alphabet raises error 2.
    ''' </summary>
    Public Function U_Base64Decode(ByVal base64String)

        Dim nChar, nLength, pGroup, nDigit, nBytes, nBinary

        base64String = _
              Replace(base64String, vbCrLf, "")
        base64String = Replace(base64String, vbTab, "")
        base64String = Replace(base64String, " ", "")

        nLength = Len(base64String)

        If nLength Mod 4 Then
            Err.Raise(1, "Base64Decode", _
                      "Bad Base64 string.")
            Exit Function
        End If

        ' Each group of four characters builds a 24-bit value by shifting in 6 bits per character.
        ' An "=" counts as 0 and reduces the number of bytes kept, so "==" leaves one byte.
        For pGroup = 1 To nLength Step 4

            nBytes = 3
            nBinary = 0

            For nChar = 0 To 3
                nDigit = Mid(base64String, pGroup + nChar, 1)
                If nDigit = "=" Then
                    nBytes = nBytes - 1
                    nDigit = 0
                Else
                    nDigit = InStr(Key, nDigit) - 1
                End If

                If nDigit = -1 Then
                    Err.Raise(2, "Base64Decode", _
                     "Bad character In Base64 string.")
                    Exit Function
                End If

                nBinary = nBinary * 64 + nDigit

            Next

            ' The value is written as 6 hex digits and split into three bytes. For example, a
            ' group with values 0, 0, 0, 1 gives "000001" and the bytes 0, 0, 1, of which only the
            ' first nBytes are kept.
            nBinary = Hex(nBinary)
            nBinary = StrDup(6 - Len(nBinary), "0") & nBinary

            Dim res As String
            res = Chr(CByte("&H" & Mid(nBinary, 1, 2))) _
                & Chr(CByte("&H" & Mid(nBinary, 3, 2))) _
                & Chr(CByte("&H" & Mid(nBinary, 5, 2)))
            res = Left(res, nBytes)
            U_Base64Decode = U_Base64Decode & res

        Next

        Return U_Base64Decode

    End Function

    Public Function Get_UserTempDir() As String
        Return System.IO.Path.GetTempPath
    End Function

    '
    ' Torna le directory windows "speciali" di tutti gli utenti vedi costanti della CSIDL_
    '
    Public Function Get_AllWindowsSpecialDir(ByVal iQuale As Int64) As String
        ' Asks SHGetFolderPath for the current location of a CSIDL folder. Only a 0 (success)
        ' result is trimmed and has its terminating null removed; any other result returns
        ' Nothing.
        Dim intResult As Int64
        Dim Str As String
        Str = Space(259)
        intResult = SHGetFolderPath(0, iQuale, 0, SHGFP_TYPE_CURRENT, Str)
        If intResult = 0 Then
            Str = RTrim(Str)
            Get_AllWindowsSpecialDir = Left(Str, Len(Str) - 1)
        Else
            Get_AllWindowsSpecialDir = Nothing
        End If
    End Function

    ''' <summary>
    ''' An empty path counts as existing. Otherwise the check changes into the directory and back
    ''' again, and any exception means it is missing. Drive roots such as "C:\" keep their
    ''' backslash, while other paths drop it before ChDir. The process's current directory changes
    ''' briefly during the check.
    ''' </summary>
    Public Function Path_Exist(ByVal Path As String) As Boolean
        Dim DirCorrente As String
        Path = RTrim(Path)
        If Path = "" Then Path_Exist = True : Exit Function
        Try
            Path = Path_AddSlash(Path)
            If Not (Mid(Path, 2, 1) = ":" And Len(Path) = 3) Then
                Path = Left(Path, Len(Path) - 1)
            Else
            End If
            DirCorrente = CurDir()
            ChDir(Path)
            ChDir(DirCorrente)
            Path_Exist = True
        Catch

            Path_Exist = False
        Finally
        End Try
    End Function

#Region " FileName e Path "
    '
    ' Torna il nome di un file dopo l'ultimo backslash
    Public Function PathName_ToFileName(ByVal PathName As String) As String
        ' Scans back from the end for the last backslash: "C:\a\b.txt" gives "b.txt", a name with
        ' no backslash is returned whole, and a trailing backslash gives "". Forward slashes are
        ' not treated as separators.
        Dim pos As Long
        Dim lens As Long
        lens = Len(PathName)
        pos = lens
        If pos = 0 Then PathName_ToFileName = "" : Exit Function
        Do
            If Mid(PathName, pos, 1) = "\" Then
                PathName_ToFileName = Right(PathName, lens - pos)
                Exit Function
            End If
            pos = pos - 1
            If pos = 0 Then PathName_ToFileName = PathName : Exit Function
        Loop
    End Function
    '
    ' torna il path senza filename.ext
    Public Function PathName_ToPath(ByVal PathName As String) As String
        ' Keeps everything up to and including the last backslash: "C:\a\b.txt" gives "C:\a\", and
        ' a name with no backslash gives "".
        Dim pos As Long
        Dim lens As Long
        lens = Len(PathName)
        pos = lens
        If pos = 0 Then PathName_ToPath = "" : Exit Function
        Do
            If Mid(PathName, pos, 1) = "\" Then
                PathName_ToPath = Left(PathName, pos)
                Exit Function
            End If
            pos = pos - 1
            If pos = 0 Then PathName_ToPath = "" : Exit Function
        Loop
    End Function
#End Region
    '
    ' Messaggio di alert al sito
    Public Sub Alert_Add(ByVal iCliente As String, ByVal imessaggio As String)

        ' Sends a fire-and-forget GET request carrying the client, the executable name, the time
        ' and the message. Every error is absorbed, so a network failure never reaches the caller.
        If iCliente = "" Then
            iCliente = "."
        End If
        Dim messaggio As String
        Dim hwr As System.Net.HttpWebRequest = Nothing
        Dim hwr2 As System.Net.HttpWebResponse = Nothing
        Try
            ' costruisce il messaggio da trasmettere
            messaggio = imessaggio
            ' CR and LF first become spaces and every space then becomes "_", so "Errore" followed
            ' by CR LF and "DB" turns into "Errore__DB". Apostrophes are dropped and the text is
            ' cut to 250 characters before URL escaping.
            messaggio = Replace(messaggio, Chr(13), " ")
            messaggio = Replace(messaggio, Chr(10), " ")
            messaggio = Replace(messaggio, " ", "_")
            messaggio = Replace(messaggio, "'", "")
            messaggio = Left(messaggio, 250)
            Const alert_ADR As String = "http://alert.example/alert_add.asp"
            Dim url As String
            url = alert_ADR & "?cliente=" & Uri.EscapeDataString(iCliente) & "&applicazione=" & Diagnostics.Process.GetCurrentProcess.ProcessName & ".exe" & "&dataora=" & Format$(Now, "dd-MM-yyyy-HH-mm-ss") & "&messaggio=" & Uri.EscapeDataString(messaggio)
            hwr = DirectCast(WebRequest.Create(url), System.Net.HttpWebRequest)
            hwr2 = hwr.GetResponse()
        Catch ex As Exception

        Finally
            ' The response is closed inside its own Try because it stays Nothing when the request
            ' failed; its body is never read.
            Try
                hwr2.Close()
            Catch ex As Exception
            End Try
            hwr2 = Nothing
            hwr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the expected reply for a challenge by joining the decimal text of four integers: a
    ''' scaled and truncated product of Numero, then Int of ln(Numero) times 1, 7 and 99. Str$ puts
    ''' a space before non-negative values, which Trim removes. For Numero = 1 the three logarithm
    ''' parts are all 0, so the text ends in "000".
    ''' </summary>
    Function Formula_Speciale(ByVal Numero As Double) As String
        Dim Num As Double
        ' Calcolo della formula speciale
        Num = Int(Numero * 99 * Abs(Math.Log(112233)) / Abs(Math.Tan(99)) * Abs(Math.Log(332211)) * 6370043 / 1857544 / 952104)
        Formula_Speciale = Trim(Str$(Num)) & Trim(Str$(Int(Math.Log(Numero)))) & _
                   Trim(Str$(Int(Math.Log(Numero) * 7))) & _
                   Trim(Str$(Int(Math.Log(Numero) * 99)))

    End Function

    ''' <summary>
    ''' Cleans the phone number passed by reference and adds a country prefix. It returns True for
    ''' any number that still has more than 4 characters after cleaning, whether or not a prefix was
    ''' added. oTel is trimmed even when the function returns False.
    ''' </summary>
    Public Function Verifica_e_Formatta_NumeroTelefono(ByRef oTel As String, ByVal iNaz As String) As Boolean
        Dim pos As Integer        ' Variabili di lavoro
        Dim A1 As String
        Verifica_e_Formatta_NumeroTelefono = False       ' Inizializzazione a false, visto che è un booleano la 
        ' funzione ritornerà True se verrà trovato un prefisso "internazionalizzato"

        oTel = Trim(oTel)
        If oTel = "" Then
            Exit Function
        End If

        ' Removes every "+" except a leading one. The search restarts at the same position because
        ' the remaining characters shift left after each removal.
        pos = InStr(oTel, "+")
        If pos = 1 Then
            pos = InStr(pos + 1, oTel, "+")
        End If
        Do While pos > 0
            oTel = Left(oTel, pos - 1) & Right(oTel, Len(oTel) - pos)
            pos = InStr(pos, oTel, "+")
        Loop

        A1 = oTel

        ' Removes every non-digit from the copy A1 except a leading "+". Replace removes all
        ' occurrences of that character at once, so later passes over it change nothing.
        For pos = 1 To Len(oTel)
            If Not (pos = 1 And Left(oTel, 1) = "+") Then
                If Not IsNumeric(Mid$(oTel, pos, 1)) Then
                    ' elimina il carattere non numerico
                    A1 = Replace(A1, Mid$(oTel, pos, 1), "")
                End If
            End If
        Next

        If oTel = "" Then Exit Function
        If Len(A1) <= 4 Then Exit Function
        If iNaz = "" Then iNaz = "ITALIA"

        ' Numbers starting with "00" are left as they are. For Italy, numbers starting with 3 or a
        ' single 0 get "+39", so "02 1234567" becomes "+39021234567". For Spain, any number not
        ' starting with "+" gets "+34" once. For France, a single leading 0 is replaced, so "01 23
        ' 45 67 89" becomes "+33123456789". Other countries are left without a prefix.
        Select Case UCase(iNaz)
            Case "ITALIA"
                If Left(A1, 1) = "3" Then      '333 numero mobile
                    A1 = "+39" & A1
                End If
                If Left(A1, 1) = "0" And Left(A1, 2) <> "00" Then  '02 fisso di milano
                    A1 = "+39" & A1
                End If
            Case "SPAIN"
                If Left(A1, 1) = "6" Then
                    A1 = "+34" & A1
                End If
                If Left(A1, 1) <> "+" And Left(A1, 2) <> "00" Then
                    A1 = "+34" & A1
                End If
            Case "FRANCE"
                If Left(A1, 1) = "0" And Left(A1, 2) <> "00" Then
                    A1 = "+33" & Mid(A1, 2)
                End If
                If Left(A1, 1) <> "+" And Left(A1, 2) <> "00" Then
                    A1 = "+33" & A1
                End If
        End Select

        oTel = A1
        Verifica_e_Formatta_NumeroTelefono = True

    End Function


    Public Function Verifica_Indirizzo_Email(ByVal Email As String) As Boolean
        Verifica_Indirizzo_Email = False
        Email = Trim(Email)
        If InStr(Email, " ") > 0 Then Exit Function
        If InStr(Email, "@") = 0 Then Exit Function
        If InStr(InStr(Email, "@"), Email, ".") = 0 Then Exit Function
        If InStr(Email, "@.") > 0 Then Exit Function
        Verifica_Indirizzo_Email = True
    End Function
End Module
