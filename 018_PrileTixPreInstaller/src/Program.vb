' Runs as a command-line helper for an installer: Main lowercases the first argument as a switch
' and hands the whole argument array to one Case function, whose integer result becomes the
' process exit code. The switches write !define files from a file's version or a settings path,
' prepare a settings XML, copy a directory tree, create a marker file, check the installed .NET 4
' version or a LocalDb instance, close running application processes, and replace text in a file.
' Each Case function reads its parameters by position from args(1) onward, and most catch their
' own exceptions and map them to negative codes. The only module-level state is hiddenMode, which
' CaseG both sets and reads.
Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Text
Imports System.Xml
Imports SqlConnector.Contracts

Module Program

    ''' <summary>
    ''' Set by CaseG from an optional /h second argument and kept for the life of the process, so a
    ''' later CaseG call in the same run kills matching processes without asking.
    ''' </summary>
    Private hiddenMode As Boolean = False

    ''' <summary>
    ''' Fuehrt Operationen waehrend der Installation durch. Im IS-Projekt kann man nur private Eigenschaften ziehen
    ''' die bei Starten der Installation gleich verfuegbar sein muessen.
    ''' PreInstaller.exe /V setupOrDllpath sofwareversionPath | direct pfad zur Programm.dll
    ''' PreInstaller.exe /C DefaultPath SettingsFilePath PathOutputFile
    ''' PreInstaller.exe /I SetupPath CopyPath
    ''' PreInstaller.exe /S
    ''' .ret 1 repeat                              OK
    ''' .ret 0 ignore                              OK
    ''' .ret -1 fail                               OK
    ''' .ret -2 input error                        OK
    ''' </summary>
    <STAThread>
    Public Function Main(args As String()) As Integer
        Try
            Dim arguments = String.Empty
            For Each arg In args
                ' adds a space if this isn't the first iteration
                arguments += CStr(IIf(String.IsNullOrEmpty(arguments), "", " ")) + arg
            Next

            If args.Count > 0 Then
                ' The switch is compared in lower case, so /V and /v both reach CaseV; an unknown
                ' switch returns -1 without writing an exit-code line.
                Select Case args(0).ToLower
                    Case "/v"
                        Return CaseV(args)
                    Case "/c"
                        Return CaseC(args)
                    Case "/i"
                        Return CaseI(args)
                    Case "/s"
                        Return CaseS(args)
                    Case "/m"
                        Return CaseM(args)
                    Case "/f"
                        Return CaseF(args)
                    Case "/l"
                        Return CaseL(args)
                    Case "/g"
                        Return CaseG(args)
                    Case "/r"
                        ' CaseR gets True for createBak only when the switch is exactly /R in
                        ' upper case; with /r the backup is deleted after a successful replace.
                        Return CaseR(args, args(0) = "/R")
                    Case Else
                        Return -1
                End Select
            Else
                Console.WriteLine("ExitCode=-1")
                Return -1
            End If
        Catch ex As Exception
            ' Exceptions not handled inside a Case function, such as a missing args(1) in CaseL,
            ' end up here and produce -2.
            Console.WriteLine("ExitCode=-2")
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Recursively copies the files under src into dest, handling subdirectories before the files
    ''' of the current level, so the tree is mirrored depth-first.
    ''' </summary>
    Private Sub CopyFiles(src As DirectoryInfo, dest As DirectoryInfo, mask As String)
        '-------- Berechnungen folgen ---------------
        Static srcInp As String = String.Empty
        ' Both Static variables are set on the first call only and kept for the rest of the
        ' process; recursive calls get subfolders as src but still need the original roots to
        ' compute relative paths.
        Static destInp As String = String.Empty
        '--------------------------------------------

        Try
            If String.IsNullOrEmpty(srcInp) Then srcInp = src.FullName.TrimEnd(Path.DirectorySeparatorChar)
            If String.IsNullOrEmpty(destInp) Then destInp = dest.FullName

            For Each dir As DirectoryInfo In src.GetDirectories()
                CopyFiles(dir, dest, mask)
            Next

            For Each item As FileInfo In src.GetFiles()
                ' The target folder is the destination root plus the file's folder with the source
                ' root text removed: for src C:\A, dest D:\B and file C:\A\x\f.txt, the folder
                ' C:\A\x becomes \x and the target folder D:\B\x.
                Dim tmp As New DirectoryInfo(destInp + item.Directory.FullName.Replace(srcInp, ""))

                If Not tmp.Exists Then tmp.Create()

                ' CopyTo is called without overwrite, so an existing target file raises an
                ' IOException, which is rethrown and turns into -2 in CaseI.
                item.CopyTo(tmp.FullName + "\" + Path.GetFileName(item.FullName))
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the Version value of the .NET Framework 4 Full key from the 32-bit view of HKLM;
    ''' returns Nothing when the key or value is absent, and also when the value fails to parse,
    ''' because TryParse sets its output to Nothing on failure.
    ''' </summary>
    Private Function GetNet4Version() As Version
        Using key As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            If key IsNot Nothing AndAlso key.GetValue("Version") IsNot Nothing Then
                Dim parsedVersion As New Version
                Version.TryParse(CStr(key.GetValue("Version")), parsedVersion)
                Return parsedVersion
            Else
                Return Nothing
            End If
        End Using
    End Function

    ''' <summary>
    ''' Writes five !define lines with the version of args(1) into args(2): the file version for an
    ''' .exe, the assembly version for a .dll. With fewer than three arguments, a missing file or
    ''' another extension nothing is written and 0 is still returned; a write failure gives -2.
    ''' </summary>
    Private Function CaseV(args As String()) As Integer
        Try
            ' SETABSTAND wird an versionstextdatei gereicht
            ' Herausfinden aktuelle version und einschreiben in Definitionsdatei
            ' <PreInstaller.exe /V Setup_path actualVersion.nsh>

            If args.Count > 2 AndAlso Not String.IsNullOrEmpty(args(1)) AndAlso File.Exists(args(1)) Then
                If Path.GetExtension(args(1)).ToLower = ".exe" Then
                    Dim vInfo = FileVersionInfo.GetVersionInfo(args(1))
                    Using writer As TextWriter = New StreamWriter(args(2), False, System.Text.Encoding.Default)
                        Dim v = String.Format("{0}.{1}.{2}.{3}", vInfo.FileMajorPart, vInfo.FileMinorPart, vInfo.FileBuildPart, vInfo.FilePrivatePart)
                        writer.WriteLine("!define VERSION """ + v + """")
                        writer.WriteLine("!define MAJOR """ + vInfo.FileMajorPart.ToString + """")
                        writer.WriteLine("!define MINOR """ + vInfo.FileMinorPart.ToString + """")
                        writer.WriteLine("!define BUILD """ + vInfo.FileBuildPart.ToString + """")
                        writer.WriteLine("!define RELEASE """ + vInfo.FilePrivatePart.ToString + """")
                        writer.Close()
                    End Using
                ElseIf Path.GetExtension(args(1)).ToLower = ".dll" Then
                    ' GetAssemblyName reads the assembly manifest without loading the assembly for
                    ' execution; a .dll that is not a managed assembly throws and leads to -2.
                    Dim asmVersion As Version = AssemblyName.GetAssemblyName(args(1)).Version
                    Using writer As TextWriter = New StreamWriter(args(2), False, System.Text.Encoding.Default)
                        Dim v = String.Format("{0}.{1}.{2}.{3}", asmVersion.Major, asmVersion.Minor, asmVersion.Build, asmVersion.Revision)
                        writer.WriteLine("!define VERSION """ + v + """")
                        writer.WriteLine("!define MAJOR """ + asmVersion.Major.ToString + """")
                        writer.WriteLine("!define MINOR """ + asmVersion.Minor.ToString + """")
                        writer.WriteLine("!define BUILD """ + asmVersion.Build.ToString + """")
                        writer.WriteLine("!define RELEASE """ + asmVersion.Revision.ToString + """")
                        writer.Close()
                    End Using
                End If
            End If
            Return 0
        Catch ex As Exception
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Expects system path, source settings file, output settings file and define file. A non-empty
    ''' system path marks the settings as multi-user and points SysPath at it; an empty one copies
    ''' the settings unchanged.
    ''' </summary>
    Private Function CaseC(args As String()) As Integer
        Try
            ' Wenn multi user wird sysconfig.xml settings.xml in commonapplicationdata Path reingekopiert;
            ' bei single user wird es in settings.xml geaendert und dann in common... reingekopiert;

            If args.Count > 4 Then
                ' When the source settings file is missing, no output settings file is produced,
                ' but the SYSPATH define below is still written.
                If Not String.IsNullOrEmpty(args(2)) AndAlso IO.File.Exists(args(2)) Then

                    If Not String.IsNullOrEmpty(args(1)) Then

                        ' multiuser

                        Dim xmlDoc As New Xml.XmlDocument()
                        ' Each SelectSingleNode below must find its param element; a missing one
                        ' yields Nothing, SetAttribute then throws and the function returns -2.
                        xmlDoc.Load(args(2))

                        'MultiUser value="true"
                        CType(xmlDoc.DocumentElement.SelectSingleNode("//settings/param[@name='MultiUser']"), Xml.XmlElement).SetAttribute("value", "true")

                        'SysPath value="C:\ProgramData\GAEB-Konverter-9" ' mit Hilfe von testPath
                        CType(xmlDoc.DocumentElement.SelectSingleNode("//settings/param[@name='SysPath']"), Xml.XmlElement).SetAttribute("value", args(1))

                        'LocalizationFileName value=""
                        CType(xmlDoc.DocumentElement.SelectSingleNode("//settings/param[@name='LocalizationFileName']"), Xml.XmlElement).SetAttribute("value", "")

                        xmlDoc.Save(args(3))
                    Else
                        ' single-user

                        File.Copy(args(2), args(3), True)
                    End If
                End If

                ' With an empty system path the define line is written with an empty quoted value.
                Using writer As TextWriter = New StreamWriter(args(4), False, System.Text.Encoding.Default)
                    writer.WriteLine("!define SYSPATH """ + args(1) + """")
                    writer.Close()
                End Using
            End If

            Return 0
        Catch ex As Exception
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Copies the directory tree args(1) into args(2), removing any double quotes from both paths
    ''' first; a missing source is not treated as an error and returns 0.
    ''' </summary>
    Private Function CaseI(args As String()) As Integer
        Try
            If args.Count > 2 AndAlso (Not String.IsNullOrEmpty(args(1)) And Not String.IsNullOrEmpty(args(2))) Then
                Dim source As New DirectoryInfo(args(1).Replace("""", ""))

                If source.Exists Then
                    Dim destin As New DirectoryInfo(args(2).Replace("""", ""))

                    ' The destination root is created up front; subfolders are created by
                    ' CopyFiles only when a file is copied into them, so empty source folders are
                    ' not reproduced.
                    If Not destin.Exists Then destin.Create()
                    CopyFiles(source, destin, "*.*")
                End If
            End If
            Return 0
        Catch ex As Exception
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' The /S switch performs no action and always reports 0.
    ''' </summary>
    Private Function CaseS(args As String()) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Compares args(1) with the installed .NET 4 version: 0 when the installed one is equal or
    ''' newer; 1 when it is older, after optionally running the program args(2) with args(3) as its
    ''' arguments; -1 when no installed version is found; -2 on bad input.
    ''' </summary>
    Private Function CaseF(args As String()) As Integer
        Try
            ' <PreInstaller.exe /F Version file.exe parameter;
            ' <Installer.exe /F versionnummer/v4/v9/v10/...> /F install.exe settings.xml;
            ' "version greater than" -versus installierte vorhandene version:
            '   wenn .NET-version groeßer als vorhandene, dann NET-installer starten;
            ' "installierte version ist gleich oder groeßer" als eingabe : 0 sonst 1;
            ' wenn fehler: return -1;

            If Not String.IsNullOrEmpty(args(1)) Then
                Dim currentVersion As Version = GetNet4Version()
                If Not currentVersion Is Nothing Then
                    Console.WriteLine("currentVersion: " + currentVersion.ToString())

                    Dim refVersion As New Version
                    ' An unparsable args(1) leaves refVersion as Nothing, so the ToString call
                    ' below throws and the result is -2.
                    Version.TryParse(args(1), refVersion)
                    Console.WriteLine("refVersion: " + refVersion.ToString())

                    ' Versions compare component by component: with 4.8 requested and 4.7.2
                    ' installed, minor 8 beats 7 and this branch runs.
                    If refVersion > currentVersion Then
                        If args.Count > 2 AndAlso Not String.IsNullOrEmpty(args(2)) AndAlso File.Exists(args(2)) Then
                            Dim secondArg As String = String.Empty
                            If args.Count > 3 Then secondArg = args(3)

                            Dim proc As New Process()
                            Dim startInfo As New ProcessStartInfo()
                            startInfo.FileName = args(2)
                            startInfo.Arguments = secondArg
                            proc.StartInfo = startInfo
                            proc.Start()
                            ' WaitForExit blocks until the started program ends, so the caller
                            ' only gets the exit code after it has finished.
                            proc.WaitForExit()
                        End If

                        ' 1 is returned even when no program path was given or the file does not
                        ' exist, and whatever the started program's own exit code was.
                        Return 1
                    Else
                        Return 0 ' äquivalente oder niedrige version
                    End If
                Else
                    Return -1
                End If
            Else
                Return -2
            End If
        Catch ex As Exception
            Return -2
        End Try
    End Function

    ''' <summary>
    ''' Returns -1 when no LocalDb instance has the same major version as args(1), otherwise 0. It
    ''' has no Try block of its own, so a missing args(1) or a failing instance query reaches Main's
    ''' handler and gives -2.
    ''' </summary>
    Private Function CaseL(args As String()) As Integer
        If Not String.IsNullOrEmpty(args(1)) Then
            Dim matchVersion As New Version
            Version.TryParse((args(1)), matchVersion)
            Dim instances = SqlConnector.LocalDb.Connector.Instances().Where(Function(i) i.Version.Major = matchVersion.Major).Select(Function(i) i).FirstOrDefault

            If instances Is Nothing Then
                Return -1
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Ensures a marker file named args(2) exists in the base folder args(1), optionally under
    ''' subfolder args(3), writing the word install and a timestamp when it has to create it.
    ''' </summary>
    Private Function CaseM(args As String()) As Integer
        Dim result As Integer = 0

        Try
            ' "/m" geht immer ganz nach hinteren - nach setup.exe aufruf
            '( Sinn davon: vorteile bei UAC-Hooking )
            '/m MSILocalAppDataFolder {~} MarkerFileName

            If args.Count <> 3 AndAlso args.Count <> 4 Then
                ' => optional param ist fehlerhaft
                result = -2
            End If

            ' A wrong argument count only sets result to -2; the function still goes on, creates
            ' the marker where it can and then returns -2. With fewer than three arguments the
            ' access to args(2) throws and the result is -1.
            Dim configPathInfo As DirectoryInfo = Nothing
            'ApplicationData
            'ApplicationData\SubFolder
            'int
            If IsNumeric(args(1)) Then
                ' A numeric args(1) is cast to an Environment.SpecialFolder value, so 26 resolves
                ' to the roaming ApplicationData folder; any other text is taken as a literal
                ' path.
                configPathInfo = New DirectoryInfo(System.Environment.GetFolderPath(CType(CInt(args(1)), Environment.SpecialFolder)))
            Else
                Try
                    configPathInfo = New DirectoryInfo(args(1))
                Catch ex As Exception
                    ' Here configPathInfo stays Nothing, so the FullName access below throws and
                    ' -1 is returned rather than -2.
                    result = -2
                End Try
            End If

            Dim configFileInfo As FileInfo
            ' An empty args(3) is treated like an absent one, giving base\marker instead of
            ' base\sub\marker.
            If args.Count < 4 OrElse args(3).Length = 0 Then
                configFileInfo = New FileInfo(Path.Combine(configPathInfo.FullName, args(2)))
            Else
                configFileInfo = New FileInfo(Path.Combine(configPathInfo.FullName, args(3), args(2)))
            End If
            ' fehlender settings datei erstellen
            If Not configFileInfo.Exists Then
                ' The timestamp is two-digit year, month, day, hour, minute and second; each colon
                ' in the format is the current culture's time separator.
                Dim textValue = "install " + Now.ToString("yy:MM:dd:HH:mm:ss")
                ' WriteAllText does not create folders, so a missing subfolder makes this throw
                ' and the function return -1; an existing marker file is left as it is.
                File.WriteAllText(configFileInfo.FullName, textValue)
            End If

            Return result
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns True for Nothing and after a Kill call that did not throw; Kill requests termination
    ''' without waiting for the process to exit.
    ''' </summary>
    Private Function KillProcess(proc As Process) As Boolean
        Try
            If proc IsNot Nothing Then
                proc.Kill()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Attempts every process even after a failure, and reports False if any single kill failed.
    ''' </summary>
    Private Function KillProcesses(procs As IEnumerable(Of Process)) As Boolean
        Dim allKilled As Boolean = True
        For Each p In procs
            If Not KillProcess(p) Then allKilled = False
        Next
        Return allKilled
    End Function

    ''' <summary>
    ''' Looks for running processes whose lowercase names begin with either of two fixed prefixes;
    ''' returns 0 when none are running or all were killed, 1 when the user cancels the prompt, -1
    ''' when a kill fails or anything throws.
    ''' </summary>
    Private Function CaseG(args As String()) As Integer
        Dim result As Integer = 0

        Try
            ' Every matching process is closed.
            Dim procs = Process.GetProcesses().Where(Function(p) p.ProcessName.ToLower().StartsWith("gaeb-konverter 9") Or _
                                                                p.ProcessName.ToLower().StartsWith("gaeb-viewer 9")).ToList()
            ' The first match only decides whether anything is running and supplies the prompt's
            ' caption; all matches are killed.
            Dim proc = procs.FirstOrDefault

            If proc IsNot Nothing Then
                ' This shortcut only applies when hiddenMode was set by an earlier CaseG call in
                ' the same process.
                If hiddenMode Then
                    If Not KillProcesses(procs) Then Return -1
                    Return 0
                End If

                ' Passing /h as the second argument skips the prompt and kills the processes
                ' straight away.
                hiddenMode = args.Length > 1 AndAlso args(1).ToLower() = "/h"

                Dim dlgRes = MsgBoxResult.Ok
                If Not hiddenMode Then
                    dlgRes = MsgBox("Um die Installation fortzusetzen, muss die Anwendung beendet werden;" & _
                                        " beenden und Installation fortsetzen ?",
                                    MsgBoxStyle.OkCancel + MsgBoxStyle.Question, proc.ProcessName)
                End If
                If dlgRes = MsgBoxResult.Ok Then
                    ' Kill does not wait for the process to exit. A failed kill returns -1.
                    If Not KillProcesses(procs) Then Return -1
                    Return 0
                Else
                    Return 1 ' fail
                End If
            Else
                Return result ' nicht gestartete
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Replaces every occurrence of args(1) in the file args(3) by args(2), writing the result to a
    ''' .new file and swapping it in with File.Replace, which keeps the old content as a backup.
    ''' Error codes are grouped by stage: -1xx reading, -2xx writing, -3xx replacing; 0 is also
    ''' returned when the text is not found and nothing changes.
    ''' </summary>
    Private Function CaseR(args As String(), createBak As Boolean) As Integer
        Try
            If args.Count() <> 4 Then
                Return -2
            End If

            If String.IsNullOrWhiteSpace(args(1)) Then
                Return -11
            End If
            If String.IsNullOrWhiteSpace(args(2)) Then
                Return -12
            End If
            If String.IsNullOrWhiteSpace(args(3)) Then
                Return -13
            End If

            Dim content As String
            ' Strict UTF-8 without BOM: invalid bytes throw DecoderFallbackException, and the file
            ' is then reread with the system default encoding; the chosen encoding is reused for
            ' writing, so the file keeps it.
            Dim fileEncoding As Encoding = New UTF8Encoding(False, True)
            ' Derived exception types are caught before their base types, ArgumentNullException
            ' before ArgumentException and the path, directory and file exceptions before
            ' IOException, so each gets its own code.
            Try
                Try
                    content = File.ReadAllText(args(3), fileEncoding)
                Catch ex As DecoderFallbackException
                    fileEncoding = Encoding.Default
                    content = File.ReadAllText(args(3), fileEncoding)
                End Try
            Catch ex As ArgumentNullException
                Return -113
            Catch ex As PathTooLongException
                Return -112
            Catch ex As NotSupportedException
                Return -111
            Catch ex As ArgumentException
                Return -110
            Catch ex As DirectoryNotFoundException
                Return -121
            Catch ex As FileNotFoundException
                Return -120
            Catch ex As UnauthorizedAccessException
                Return -131
            Catch ex As Security.SecurityException
                Return -130
            Catch ex As IOException
                Return -190
            End Try

            ' A file that is empty or holds only whitespace is rejected with -20 before anything
            ' is written.
            If String.IsNullOrWhiteSpace(content) Then
                Return -20
            End If

            Dim bakFile As String = String.Empty

            If content.Contains(args(1)) Then
                ' Only the replacement passes through ReplaceControlChars, so a literal \n\r in
                ' the search text is not converted.
                content = content.Replace(args(1), ReplaceControlChars(args(2)))
                Dim newFile As String = args(3) & ".new"

                ' The backup name is chosen before writing so that it never matches an existing
                ' file; see GenerateBackupPath.
                bakFile = GenerateBackupPath(args(3))

                Try
                    File.WriteAllText(newFile, content, fileEncoding)
                Catch ex As ArgumentNullException
                    Return -213
                Catch ex As PathTooLongException
                    Return -212
                Catch ex As NotSupportedException
                    Return -211
                Catch ex As ArgumentException
                    Return -210
                Catch ex As DirectoryNotFoundException
                    Return -221
                Catch ex As UnauthorizedAccessException
                    Return -231
                Catch ex As Security.SecurityException
                    Return -230
                Catch ex As IOException
                    Return -290
                End Try

                Try
                    ' File.Replace moves the .new file onto args(3) and renames the original to
                    ' bakFile, so afterwards the .new file is gone.
                    File.Replace(newFile, args(3), bakFile)
                Catch ex As ArgumentNullException
                    Return -313
                Catch ex As PathTooLongException
                    Return -312
                Catch ex As ArgumentException
                    Return -310
                Catch ex As DriveNotFoundException
                    Return -322
                Catch ex As FileNotFoundException
                    Return -320
                Catch ex As UnauthorizedAccessException
                    Return -331
                Catch ex As PlatformNotSupportedException
                    Return -340
                Catch ex As IOException
                    Return -390
                End Try
            End If

            ' Without createBak the backup left by File.Replace is removed; bakFile stays empty
            ' when the text was not found, so then nothing is deleted.
            If Not createBak AndAlso Not String.IsNullOrEmpty(bakFile) Then
                File.Delete(bakFile)
            End If

            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Turns each backslash-n backslash-r sequence, in that order, into a real CR LF pair; the
    ''' sequence written as \r\n is left unchanged.
    ''' </summary>
    Private Function ReplaceControlChars(source As String) As String
        Return source.Replace("\n\r", vbCrLf)
    End Function

    ''' <summary>
    ''' Appends .bak until the name is free: for data.txt, with data.txt.bak already present, the
    ''' result is data.txt.bak.bak.
    ''' </summary>
    Private Function GenerateBackupPath(filePath As String) As String
        Dim builder As New StringBuilder(filePath)
        builder.Append(".bak")

        While (File.Exists(builder.ToString()))
            builder.Append(".bak")
        End While

        Return builder.ToString()
    End Function
End Module
