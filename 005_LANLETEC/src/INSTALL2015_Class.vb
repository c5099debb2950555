''' <summary>
''' Bundles the program folder into a self-extracting package and installs it into the user profile
''' or into h:\LANLETEC.
''' </summary>
Public Class INSTALL2015_Class
    Dim Target As String
    Dim FSource As String
    Dim PROGROOT As String
    Dim PROGDIR As String
    Dim DESKTOPDIR As String

    Public INSTALLNAME As String
    Public ISVISUALSTUDIO As Boolean
    Public FORBIDDENFILES As New SortedList

    Public Sub Check()
        Dim s = My.Computer.Info.OSFullName
        Dim f2 As String = My.Application.Info.DirectoryPath & "\visualstudio.txt"

        ' The marker file is never packaged (see CopyDataFiles), so an installed copy reports
        ' False.
        If My.Computer.FileSystem.FileExists(f2) Then
            ISVISUALSTUDIO = True
        Else
            ISVISUALSTUDIO = False
        End If
    End Sub


    Friend Sub MakeXML(FNO As String)
        Dim FN As String = FNO & "\ENV.XML"
        MakeNewXML(FN)
    End Sub

    ''' <summary>
    ''' Overwrites FN with an empty XML root element.
    ''' </summary>
    Public Sub MakeNewXML(FN As String)

        Dim file As System.IO.StreamWriter
        file = My.Computer.FileSystem.OpenTextFileWriter(FN, False)
        file.WriteLine("<?xml version=""1.0""?>")
        file.WriteLine("<!DOCTYPE XML[]>")
        file.WriteLine("<XML>")
        file.WriteLine()
        file.WriteLine("</XML>")
        file.Close()

    End Sub

    Public Sub GoCreate()
        GoCreateALL("")
    End Sub


    Public Sub GoCreateATHENA()
        GoCreateALL("_ATHENA")
    End Sub

    Private Sub GoCreateALL(stub As String)


        Dim FN As String = My.Application.Info.DirectoryPath & "\create" & stub & ".bat"
        Dim file As System.IO.StreamWriter
        file = My.Computer.FileSystem.OpenTextFileWriter(FN, False, System.Text.Encoding.ASCII)

        file.WriteLine("pause start ")
        file.WriteLine("C:")
        file.WriteLine("cd c:\temp")
        ' The batch first changes to c:\temp, where GenerateSED writes the SED named here.
        Dim OUT As String = My.Application.Info.DirectoryPath & "\iexpress /N " & INSTALLNAME & stub & ".SED"
        file.WriteLine(OUT)
        file.WriteLine(" pause ok")

        file.Close()

        CopyDataFiles(stub)

        ' MAKE the SED file

        GenerateSED(stub)

        'create a windows SHELL class instance to run the BAT for the IEXPRESS run
        'COPY the BAT file to C:\TEMP zo you can always go back to a command window
        'to enjecto run the bat file (this copying can only be done in a WINDOWS SHELL)
        'run the BAT file with the SHELL.RUN

        Dim WshShell As New IWshRuntimeLibrary.WshShell
        My.Computer.FileSystem.CopyFile("c:\temp\" & INSTALLNAME & "BIN\CREATE" & stub & ".BAT", "c:\temp\create" & stub & ".bat", True)
        OUT = "cmd.exe /C C:\temp\CREATE" & stub & ".BAT"
        Application.DoEvents()
        ' Waits for the batch, including its pause prompts, before the message below.
        WshShell.Run(OUT, 1, True)
        MsgBox("CREATE " & stub & "DONE")

    End Sub

    Private Sub CopyDataFiles(stub As String)

        ' Order matters. The VISUALSTUDIO.TXT pass renames ENV.XML to ENV_BACKUP.XML, so the
        ' ENV.XML pass no longer matches and the file ships as the backup. Listing ENV.XML first
        ' would drop it instead.
        Dim FNtest As String = "VISUALSTUDIO.TXT|ENV.XML"

        Dim SUB1, SUB2 As String

        Dim jj As Integer
        Dim IsOK As Boolean


        ' Split now, because FNtest is reused as a scratch variable below.
        Dim FTes() As String = FNtest.Split("|")
        'check if file is a forbidden file: stop copy
        ' check if file is an allowed file : make a copy
        ' VISUALSTUDIO.TXT MAY NOT BE ADDED TO INSTALL
        ' ALL OTHER ADD

        Dim THISYEAR As Integer = Now.Year - 2000
        ' SUB1 becomes yyMMdd, so month 3 and day 7 give the last four characters "0307".
        SUB1 = Format(THISYEAR, "00")
        THISYEAR = Now.Month
        SUB1 = SUB1 + Format(THISYEAR, "00")
        THISYEAR = Now.Day
        SUB1 = SUB1 + Format(THISYEAR, "00")
     
        Target = "c:\temp\" & SUB1 & "_" & INSTALLNAME & stub & ".EXE"
        FSource = "c:\temp\" & INSTALLNAME & "BIN"
        Dim FK As System.IO.StreamWriter
        Try
            ' Clears the previous staging folder, since GenerateSED lists every file in it. A
            ' missing folder is ignored.
            My.Computer.FileSystem.DeleteDirectory(FSource, FileIO.DeleteDirectoryOption.DeleteAllContents)

        Catch ex As Exception


        End Try
        My.Computer.FileSystem.CreateDirectory(FSource)

        For Each SUB1 In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath)
            SUB2 = My.Computer.FileSystem.GetName(SUB1).ToUpper

            ' Keys are upper-case names. The value "N" ships the file with "_NEW" before the first
            ' dot: "CFG.INI" becomes "CFG_NEW.INI" and "A.B.TXT" becomes "A_NEW.B.TXT". Any other
            ' value skips the file. A name marked "N" must contain a dot, or Substring throws.
            If FORBIDDENFILES.Contains(SUB2) Then
                FNtest = FORBIDDENFILES(SUB2)
                If FNtest = "N" Then
                    jj = SUB2.IndexOf(".")
                    SUB2 = SUB2.Substring(0, jj) & "_NEW" & SUB2.Substring(jj, SUB2.Length - jj)
                Else
                    Continue For
                End If
            End If
            IsOK = True

            For Each FNtest In FTes
                ' A trailing "*" makes the entry a prefix match.
                If FNtest.EndsWith("*") Then
                    FNtest = FNtest.Substring(0, FNtest.Length - 1)
                    If SUB2.ToUpper.StartsWith(FNtest) Then
                        IsOK = False

                    End If
                Else
                    If SUB2.ToUpper = FNtest Then IsOK = False
                    If SUB2.ToUpper = "ENV.XML" Then SUB2 = "ENV_BACKUP.XML"
                End If
            Next

            If IsOK Then
                My.Computer.FileSystem.CopyFile(SUB1, FSource & "\" & SUB2, True)
            End If
        Next SUB1

        ' Written after the copy loop so the marker lands in the staging folder and the package.
        ' It holds "F" for the plain build and "T" for the _ATHENA build.
        FK = My.Computer.FileSystem.OpenTextFileWriter(FSource & "\" & "ATHENA.TXT", False, System.Text.Encoding.ASCII)

        If stub = "" Then
            FK.WriteLine("F")
        Else
            FK.WriteLine("T")
        End If
        FK.Close()


        For Each SUB1 In My.Computer.FileSystem.GetDirectories(My.Application.Info.DirectoryPath)
            SUB2 = My.Computer.FileSystem.GetName(SUB1)
            CopyDataFiles_(SUB1, SUB2)
        Next SUB1


    End Sub

    Private Sub CopyDataFiles_(DIRPATH As String, PREAMBLE As String)
        Dim SUB1, SUB2 As String
        Dim FNtest As String
        Dim jj As Integer
        For Each SUB1 In My.Computer.FileSystem.GetFiles(DIRPATH)
            SUB2 = My.Computer.FileSystem.GetName(SUB1)
            FNtest = SUB2.ToUpper
            If FORBIDDENFILES.Contains(FNtest) Then
                FNtest = FORBIDDENFILES(FNtest)
                If FNtest = "N" Then
                    jj = SUB2.IndexOf(".")
                    SUB2 = SUB2.Substring(0, jj) & "_NEW" & SUB2.Substring(jj, SUB2.Length - jj)
                Else
                    Continue For
                End If
            End If
            My.Computer.FileSystem.CopyFile(SUB1, FSource & "\" & PREAMBLE & "@" & SUB2, True)
        Next SUB1

        For Each SUB1 In My.Computer.FileSystem.GetDirectories(DIRPATH)
            SUB2 = My.Computer.FileSystem.GetName(SUB1)
            ' The comparison is case-sensitive and applies to nested folders only. The loop in CopyDataFiles
            ' does not check for Archive.
            If SUB2 <> "Archive" Then CopyDataFiles_(SUB1, PREAMBLE & "@" & SUB2)
        Next

    End Sub

    ''' <summary>
    ''' Turns the _MODEL.SED template into the SED that lists every staged file.
    ''' </summary>
    Private Sub GenerateSED(stub As String)
        ' a SED FILE is a control file for the creation of a self extraction package (EXE file) for wihch it uses the IEXPRESS  command
        ' the SED template file is located in the BIN directory of the install
        ' the SED template must become a SED file: while copying the template we must replace the FILE0="xxx" section
        ' with all the files that must be added to the SELF EXTRACT package
        ' the statement  'FILE0=%FILE0%'  is always replaced with "FILE0=file0" filer all filenames without special characters


        Dim file As System.IO.StreamReader
        Dim file2 As System.IO.StreamWriter
        Dim SUB1 As String
        Dim SUB2 As String
        Dim jj As Integer
        Dim BUFI(), BUFO() As Byte
        Dim RES As New Collection


        SUB1 = My.Application.Info.DirectoryPath & "\" & INSTALLNAME & stub & "_MODEL.SED"
        file = My.Computer.FileSystem.OpenTextFileReader(SUB1)
        SUB1 = "c:\temp\" & INSTALLNAME & stub & ".SED"
        file2 = My.Computer.FileSystem.OpenTextFileWriter(SUB1, False)

        ' The template must contain a line starting with FILE0; at end of file ReadLine returns
        ' Nothing and StartsWith throws. The FILE0 line itself is not copied.
        Do While True
            SUB1 = file.ReadLine
            ' TargetName lines holding a % placeholder are kept as they are.
            If SUB1.StartsWith("TargetName=") And Not SUB1.Contains("%") Then
                file2.WriteLine("TargetName=" & Target)
            ElseIf SUB1.StartsWith("FILE0") Then
                Exit Do
            Else
                file2.WriteLine(SUB1)
            End If
        Loop
        jj = 0
        ' With three staged files this writes FILE0 to FILE2 and queues %FILE0%= to %FILE2%=.
        For Each SUB1 In My.Computer.FileSystem.GetFiles(FSource)
            SUB2 = My.Computer.FileSystem.GetName(SUB1)
            file2.WriteLine("FILE" & jj & "=" & ControlChars.Quote & SUB2 & ControlChars.Quote)
            RES.Add("%FILE" & jj & "%=")
            jj = jj + 1
        Next SUB1
        ' Exactly three template lines after FILE0 are copied. Later template lines are dropped,
        ' so the queued %FILEn%= entries end the file.
        For jj = 1 To 3
            file2.WriteLine(file.ReadLine)
        Next
        For Each SUB1 In RES
            file2.WriteLine(SUB1)
        Next
        file2.Close()
        file.Close()
   

        'IEXPRESS DOES NOT SUPPORT UNICODE in the SED file, only ANSII
        ' U+2013 is a unicode character: ITS PRESENCE IN THE SED FILE WILL RESULT IN A CORRUPT SED FILE
        ' writealltext (writeallbytes in visual STUDIO 2015() will write the file as a UTF-16 file
        ' by doing that it will insert 3 additional bytes at the START of the file:
        ' these unusual bytes will result in a coprupt inout file for the AATHENA INSTALL.PS1 file (PS1 wants a clear ASCII input)
        ' the solution is to find out which 3 bytes are added at the start of the file:
        ' char 255 254 60
        ' these 3 bytes must be filtered from the SED file
        ' we will copy the corupt FILE0 file to an array of bytes: we skip the first 3 bytes and writ that to the SED file in ANSI


        SUB1 = "c:\temp\" & INSTALLNAME & stub & ".SED"
        BUFI = My.Computer.FileSystem.ReadAllBytes(SUB1)
        ' Drops exactly the first three bytes, whatever they are: a 100-byte file (bounds 0..99)
        ' becomes 97 bytes. The count is tied to what the writer opened above puts at the start of the
        ' file.
        ReDim BUFO(BUFI.GetUpperBound(0) - 3)
        For jj = 0 To BUFI.GetUpperBound(0) - 3
            BUFO(jj) = BUFI(jj + 3)
        Next
        SUB1 = "c:\temp\" & INSTALLNAME & stub & ".SED"

        My.Computer.FileSystem.WriteAllBytes(SUB1, BUFO, False)

    End Sub
    Public Sub GoInstall()

        ' copy all files in the binary directory to the user profile directory
        MsgBox("Installing Part 1")
        Dim UPROF As String = My.Application.GetEnvironmentVariable("USERPROFILE")

        ' Requires a drive-letter path: "C:\..." passes and a UNC path starting "\\" fails.
        If UPROF.Substring(1, 2) <> ":\" Then
            MsgBox("wrong user profile envirenmont variable: " & UPROF & "   cannot install APPLICATION")
            Exit Sub
        End If
        UPROF = UPROF & "\" & INSTALLNAME

        If Not My.Computer.FileSystem.DirectoryExists(UPROF) Then
            Try
                My.Computer.FileSystem.CreateDirectory(UPROF)
            Catch ex As Exception
                MsgBox(" cannot create install directory: " & UPROF & "    cannot install TESTcentrum")
                Exit Sub
            End Try
        End If

        Dim DR As String
        DR = My.Application.Info.DirectoryPath
        Try
            For Each f As String In My.Computer.FileSystem.GetFiles _
    (DR)
                Dim fn As String = My.Computer.FileSystem.GetName(f)
                Try
                    My.Computer.FileSystem.CopyFile(DR & "\" & fn, UPROF & "\" & fn, True)
                Catch ex As Exception
                    MsgBox(" cannot copy from: " & DR & "\" & fn & " to: " & UPROF & "\" & fn)

                    ' Raises a new error so the outer handler stops the whole copy at the first failed file.
                    Err.Raise(9999, "", "")

                End Try
            Next
        Catch ex As Exception
            MsgBox(" cannot copy install directory from: " & DR & " to: " & UPROF)
            MsgBox("cannot install " & INSTALLNAME)

            Exit Sub

        End Try

        ' NOW:: THE SECOND PART OF THE INSTALL THAT BEGINS WITH GOINSTALL!
        MsgBox("install2")
        GoInstall2()

        Dim E1, E2 As String
        E1 = UPROF & "\ENV.XML"
        E2 = UPROF & "\ENV_BACKUP.XML"
        ' Creates ENV.XML from the packaged backup only when it is missing, so an existing ENV.XML
        ' survives a reinstall. ENV_BACKUP.XML must be present.
        If Not My.Computer.FileSystem.FileExists(E1) Then
            MsgBox("Making new ENV.XML from install")
            My.Computer.FileSystem.CopyFile(E2, E1)
        End If
        MsgBox("install OK")

    End Sub

    Private Sub GoInstall2()
        Dim RES As Boolean
        RES = False

        ' CheckINSTALL sets PROGDIR, which InstallSubDirectories reads, so keep this order.
        CheckINSTALL()

        InstallSubDirectories()


    End Sub

    Private Sub CheckINSTALL()

        Dim SS As String
        Dim BG As String

        'get version of the OS
        SS = My.Computer.Info.OSFullName
        PROGROOT = My.Application.GetEnvironmentVariable("USERPROFILE")

        DESKTOPDIR = My.Computer.FileSystem.SpecialDirectories.Desktop
        ' Must equal UPROF in GoInstall, where the files were copied.
        PROGDIR = PROGROOT & "\" & INSTALLNAME
        BG = ""

        ' REMOVE ICON FROM DESKTOPDIR

        Try

            BG = DESKTOPDIR & "\" & INSTALLNAME & ".LNK"

            ' A missing shortcut is ignored. BG is set before the delete, so the shortcut below is
            ' still created when the delete fails.
            My.Computer.FileSystem.DeleteFile(BG)
        Catch ex As Exception

        End Try

        ' create the windows shortcut
        Try
            Dim WshShell As New IWshRuntimeLibrary.WshShell
            Dim MyShortcut As IWshRuntimeLibrary.IWshShortcut
            MyShortcut = WshShell.CreateShortcut(BG)
            With MyShortcut
                .TargetPath = PROGDIR & "\" & INSTALLNAME & ".exe"
                .WindowStyle = 1
                .Description = "Run " & INSTALLNAME
                .WorkingDirectory = PROGDIR
                .Save()
            End With
        Catch ex As Exception
            MsgBox("Create shortcut error : mail support@installer.example")

        End Try

    End Sub

    Private Sub InstallSubDirectories()

        InstallSubDirectories_(PROGDIR)


    End Sub

    Private Sub InstallSubDirectories_(DR As String)
        Dim SUB1, SUB2 As String
        Dim DR2, FN2 As String
        Dim jj As Integer

        For Each SUB1 In My.Computer.FileSystem.GetFiles(DR)
            SUB2 = My.Computer.FileSystem.GetName(SUB1)
            If SUB2.Contains("@") Then
                jj = SUB2.IndexOf("@")
                DR2 = DR & "\" & SUB2.Substring(0, jj)
                FN2 = SUB2.Substring(jj + 1, SUB2.Length - jj - 1)
                If Not My.Computer.FileSystem.DirectoryExists(DR2) Then
                    My.Computer.FileSystem.CreateDirectory(DR2)
                End If

                'copy confidential files from the install package to the deploy directory
                ' BUT: NEVER COPY IF THE FILE AND DIRECTORRY ALREADY EXISTS IN THE AREA DIRECTORY 
                Dim F As String = DR2 & "\" & FN2
                ' An existing file under a path containing "\TESTS" (case-sensitive) is kept and
                ' the flat file stays where it is. Everywhere else the move overwrites.
                If My.Computer.FileSystem.FileExists(F) And DR2.Contains("\TESTS") Then
                Else
                    My.Computer.FileSystem.MoveFile(DR & "\" & SUB2, DR2 & "\" & FN2, True)
                End If
            End If
        Next SUB1
        ' Listed after the moves, so folders created above are visited too.
        For Each DR2 In My.Computer.FileSystem.GetDirectories(DR)

            InstallSubDirectories_(DR2)
        Next DR2

    End Sub

    Private Sub LogAdd(MES As String, makenew As Boolean, MsgBoxTO As Boolean)

        Dim FILE As System.IO.StreamWriter

        ' makenew starts a fresh log; otherwise it appends. A missing h:\temp aborts with an
        ' error.
        If makenew Then
            If Not My.Computer.FileSystem.DirectoryExists("h:/temp") Then
                MsgBox(" cannot access h:\temp : create and reinstall")
                Err.Raise(999)

            End If
            FILE = My.Computer.FileSystem.OpenTextFileWriter("h:\temp\PSPHALOG1.TXT", False)
        Else
            FILE = My.Computer.FileSystem.OpenTextFileWriter("h:\temp\PSPHALOG1.TXT", True)
        End If
        FILE.WriteLine(Now & vbTab & MES)
        FILE.Close()
        If MsgBoxTO Then MsgBox(MES)
    End Sub

    Public Sub GoInstall_ATHENA()
        LogAdd("Installing Part 1  (ATHENA 13 MAR 2016)", True, True)
        Dim newpathroot As String = "h:\LANLETEC"

        ' NOW creating the new install directory
        If Not My.Computer.FileSystem.DirectoryExists(newpathroot) Then
            Try
                My.Computer.FileSystem.CreateDirectory(newpathroot)
            Catch ex As Exception
                LogAdd(" cannot create install directory: " & newpathroot & "    cannot install LANLETEC", False, True)
                Err.Raise(999)
            End Try
        End If

        Dim DR As String
        DR = My.Application.Info.DirectoryPath
        Try
            For Each f As String In My.Computer.FileSystem.GetFiles _
    (DR)
                Dim fn As String = My.Computer.FileSystem.GetName(f)
                Try
                    My.Computer.FileSystem.CopyFile(DR & "\" & fn, newpathroot & "\" & fn, True)
                Catch ex As Exception
                    ' IF SOMETHING DIFFERENT IS DIFFERENT AN ERROR OCCURED: ugly design
                    If Not (fn = "MSFLXGRD.OCX") Then
                        LogAdd(" cannot copy from: " & DR & "\" & fn & " to: " & newpathroot & "\" & fn, False, True)
                        Err.Raise(999)
                    End If


                End Try
            Next
        Catch ex As Exception
            MsgBox(" cannot copy install directory from: " & DR & " to: " & newpathroot)
            MsgBox("cannot install LANLETEC on athena")
            Err.Raise(999)

        End Try

   

        Dim E1, E2 As String
        E1 = newpathroot & "\ENV.XML"
        E2 = newpathroot & "\ENV_BACKUP.XML"
        If Not My.Computer.FileSystem.FileExists(E1) Then
            MsgBox("Making new ENV.XML from install")
            My.Computer.FileSystem.CopyFile(E2, E1)
        End If

        LogAdd("installing part 2 ATHENA", False, False)
        GoInstall2_ATHENA()

    End Sub

    ''' <summary>
    ''' Always ends by raising error 999, so GoInstall_ATHENA never returns normally.
    ''' </summary>
    Private Sub GoInstall2_ATHENA()
        Dim RES As Boolean
        RES = False

        CheckINSTALL_ATHENA()

        InstallSubDirectories()

        LogAdd("done", False, True)

        'exit program from remote (ATHENA) batch file
        Err.Raise(999)

    End Sub

    Private Sub CheckINSTALL_ATHENA()

        Dim SS As String
        Dim BG As String

        'get version of the OS
        SS = My.Computer.Info.OSFullName


        ' Must match newpathroot in GoInstall_ATHENA, because InstallSubDirectories works from it.
        ' The shortcut target here does not use INSTALLNAME.
        PROGDIR = "h:\LANLETEC"
        BG = ""


        ' REMOVE ICON FROM DESKTOPDIR

        Try

            BG = "h:\LANLETEC.LNK"

            My.Computer.FileSystem.DeleteFile(BG)
        Catch ex As Exception

        End Try

        ' create the windows shortcut
        Try
            Dim WshShell As New IWshRuntimeLibrary.WshShell
            Dim MyShortcut As IWshRuntimeLibrary.IWshShortcut
            MyShortcut = WshShell.CreateShortcut(BG)
            With MyShortcut
                .TargetPath = "h:\LANLETEC" & "\" & "LANLETEC" & ".exe"
                .WindowStyle = 1
                .Description = "Run LANLETEC"
                .WorkingDirectory = PROGDIR
                .Save()
            End With
            MsgBox(" A shortcut: <LimeSurveyDB> is created on the h: root directory")
        Catch ex As Exception
            MsgBox("Create shortcut error : mail support@installer.example")
            Err.Raise(999)

        End Try

    End Sub


End Class
