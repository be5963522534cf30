' Wraps System.IO calls and the kernel32 GetDriveType function in routines that report outcomes as
' Integer status codes, Booleans or empty strings, and most bodies run inside Try blocks whose
' Catch turns an exception into -1, 9 or an empty result. CheckPath runs CheckDrive on a path's
' root, then CheckFolder on its directory, then CheckFile, and stops at the first blocking code.
' The list functions size a 1-based array from a first directory read and fill it from a second.
' SwapPathName takes a free name from GetTempFileName and makes three RenameFile calls, undoing
' earlier steps when a later one fails.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal

Public Module FileLib

    ''' <summary>
    ''' Return values of GetDriveType; CheckDrive groups them into its own codes and reports
    ''' DRIVE_UNKNOWN and DRIVE_NO_ROOT_DIR as 9.
    ''' </summary>
    Public Const DRIVE_UNKNOWN As Integer = 0
    Public Const DRIVE_NO_ROOT_DIR As Integer = 1
    Public Const DRIVE_REMOVABLE As Integer = 2
    Public Const DRIVE_FIXED As Integer = 3
    Public Const DRIVE_REMOTE As Integer = 4
    Public Const DRIVE_CDROM As Integer = 5
    Public Const DRIVE_RAMDISK As Integer = 6

    ''' <summary>
    ''' The argument must be a root path ending in a directory separator.
    ''' </summary>
    Public Declare Auto Function GetDriveType Lib "kernel32.dll" (
                   <MarshalAs(UnmanagedType.LPTStr)> ByVal nDrive As String) As Integer

    ''' <summary>
    ''' Returns the application domain's base directory, or an empty string if reading it throws.
    ''' </summary>
    Public Function AppPath() As String

        Try
            AppPath = System.AppDomain.CurrentDomain.BaseDirectory
        Catch
            AppPath = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 for a reachable removable, fixed, network or RAM drive, 1 for a reachable CD-ROM,
    ''' 8 when a removable or CD-ROM root is not found, 7 when the root of another known type is not
    ''' found, 9 for any other type, and -1 on an exception.
    ''' </summary>
    Public Function CheckDrive(DriveName As String) As Integer
        Dim DriveRoot As String
        Dim RetCode As Integer

        Try
            ' Reduces the path to its root, so "c:" and "c:\data\x.txt" both end up as "C:\" once
            ' the separator below is appended, which GetDriveType needs.
            DriveRoot = System.IO.Path.GetPathRoot(DriveName).ToUpper()

            If Not DriveRoot.EndsWith(IO.Path.DirectorySeparatorChar) Then
                DriveRoot = DriveRoot & IO.Path.DirectorySeparatorChar
            End If

            RetCode = GetDriveType(DriveRoot)

            Select Case (RetCode)
                Case DRIVE_REMOVABLE, DRIVE_FIXED, DRIVE_REMOTE, DRIVE_CDROM, DRIVE_RAMDISK

                    ' A drive of a known type whose root directory is not found gets 7 or 8
                    ' instead of 0 or 1.
                    If System.IO.Directory.Exists(DriveRoot) Then

                        Select Case (RetCode)

                            Case DRIVE_CDROM
                                CheckDrive = 1

                            Case Else
                                CheckDrive = 0

                        End Select

                    Else

                        Select Case (RetCode)

                            Case DRIVE_REMOVABLE, DRIVE_CDROM
                                CheckDrive = 8

                            Case Else
                                CheckDrive = 7

                        End Select

                    End If

                Case Else
                    CheckDrive = 9

            End Select

        Catch
            CheckDrive = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 if the folder exists, 1 if it does not, and 9 if the check throws.
    ''' </summary>
    Public Function CheckFolder(FolderName As String) As Integer

        Try

            If System.IO.Directory.Exists(FolderName) Then
                CheckFolder = 0
            Else
                CheckFolder = 1
            End If

        Catch
            CheckFolder = 9
        End Try

    End Function

    ''' <summary>
    ''' A blank or whitespace-only name returns False without touching the file system.
    ''' </summary>
    Public Function FileExist(PathName As String) As Boolean

        If PathName.Trim() = "" Then
            FileExist = False
            Exit Function
        End If

        Try

            FileExist = System.IO.File.Exists(PathName)
        Catch
            FileExist = False
        End Try

    End Function

    ''' <summary>
    ''' Opens the file for reading and writing with FileShare.None and closes it at once, so 0 means
    ''' no other handle blocked it and writing was allowed. It returns 1 for a missing file, 2 for
    ''' an IOException such as a sharing conflict, and 9 for any other exception.
    ''' </summary>
    Public Function CheckFile(PathName As String) As Integer

        If Not System.IO.File.Exists(PathName) Then
            CheckFile = 1
            Exit Function
        End If

        Try
            Dim AFileStream As System.IO.FileStream
            AFileStream = System.IO.File.Open(PathName,
                                              IO.FileMode.Open,
                                              IO.FileAccess.ReadWrite,
                                              IO.FileShare.None)

            AFileStream.Close()
            CheckFile = 0

        Catch ex1 As System.IO.IOException
            CheckFile = 2

        Catch ex2 As Exception
            CheckFile = 9
        End Try

    End Function

    ''' <summary>
    ''' Returns the first blocking code from the drive, folder and file checks in that order, so 1
    ''' can mean either a missing folder or a missing file. A relative name has no root, so the
    ''' drive check is skipped for it.
    ''' </summary>
    Public Function CheckPath(PathName As String) As Integer
        Dim TmpStr As String
        Dim RetCode As Integer

        Try
            TmpStr = System.IO.Path.GetPathRoot(PathName)

            If TmpStr <> "" Then
                RetCode = CheckDrive(TmpStr)
                ' CheckDrive's 0 and 1 both mean the drive is usable, so only 7, 8 and 9 stop
                ' here; its -1 is below 1 and lets the check go on.
                If RetCode > 1 Then
                    CheckPath = RetCode
                    Exit Function
                End If
            End If

            ' GetDirectoryName gives Nothing for a root and "" for a bare file name; VB compares
            ' both as equal to "", so the folder check is skipped in either case.
            TmpStr = System.IO.Path.GetDirectoryName(PathName)
            If TmpStr <> "" Then
                RetCode = CheckFolder(TmpStr)
                If RetCode > 0 Then
                    CheckPath = RetCode
                    Exit Function
                End If
            End If

            CheckPath = CheckFile(PathName)

        Catch
            CheckPath = -1
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the path from its root one component at a time. Each component is used as a search
    ''' pattern in the folder reached so far, and the single match's FullName supplies the name as
    ''' the file system stores it. For "C:\a\b", "a" is looked up in "C:\", then "b" in that result.
    ''' </summary>
    Function GetLongFileName(ShortName As String) As String

        If ShortName.Trim() = "" Then
            GetLongFileName = ""
            Exit Function
        End If

        ' Names that begin with two backslashes, such as UNC paths, are returned unchanged.
        If ShortName.StartsWith("\\") Then
            GetLongFileName = ShortName
            Exit Function
        End If

        Try
            Dim RootName As String: Dim SubNamePart As String()
            Dim Dir As System.IO.DirectoryInfo
            Dim FSI As System.IO.FileSystemInfo()
            Dim TmpStr As String

            RootName = System.IO.Path.GetPathRoot(ShortName)
            TmpStr = ShortName.Substring(RootName.Length())
            SubNamePart = TmpStr.Split(New Char() {System.IO.Path.DirectorySeparatorChar})
            TmpStr = RootName

            For Each SingleSubName As String In SubNamePart
                Dir = New System.IO.DirectoryInfo(TmpStr)
                FSI = Dir.GetFileSystemInfos(SingleSubName)

                ' No match, or several matches from a wildcard in the component, ends the walk
                ' with an empty string.
                If FSI.Length = 1 Then
                    TmpStr = FSI(0).FullName
                Else
                    GetLongFileName = ""
                    Exit Function
                End If
            Next

            GetLongFileName = TmpStr

        Catch
            GetLongFileName = ""
        End Try

    End Function

    ''' <summary>
    ''' Tries "_0000001.tmp", "_0000002.tmp" and so on, with the number padded by "D7", and returns
    ''' the first name that does not exist; the file itself is not created. It returns an empty
    ''' string for a blank or missing folder, when all 9,999,999 names are taken, or on an
    ''' exception.
    ''' </summary>
    Public Function GetTempFileName(FolderName As String) As String

        If FolderName.Trim() = "" Then
            GetTempFileName = ""
            Exit Function
        End If

        If Not System.IO.Directory.Exists(FolderName) Then
            GetTempFileName = ""
            Exit Function
        End If

        Try
            Dim NameToCheck As String

            For Num = 1 To 9999999
                NameToCheck = System.IO.Path.Combine(FolderName,
                                                     "_" & Num.ToString("D7") & ".tmp")
                If Not System.IO.File.Exists(NameToCheck) Then
                    GetTempFileName = NameToCheck
                    Exit Function
                End If
            Next

            GetTempFileName = ""

        Catch
            GetTempFileName = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 for a missing folder, 0 on success (including an empty folder) and -1 on an
    ''' exception. With entries present, List gets Count + 1 slots filled from index 1, and index 0
    ''' is left unset; with no entries, List is left as passed in.
    ''' </summary>
    Public Function GetFolderList(FolderName As String,
                                  ByRef List() As String,
                                  ByRef Count As Integer) As Integer
        Dim NumCur As Integer

        Count = 0

        If Not System.IO.Directory.Exists(FolderName) Then
            GetFolderList = 1
            Exit Function
        End If

        Try
            ' Count and the array size come from this first listing and the loop lists the folder
            ' again; if the second listing is longer, the out-of-range index is caught and gives
            ' -1.
            Count = System.IO.Directory.GetDirectories(FolderName).Length

            If Count < 1 Then
                GetFolderList = 0
                Exit Function
            End If

            ReDim List(Count)
            NumCur = 1

            For Each ACurName As String In System.IO.Directory.GetDirectories(FolderName)
                List(NumCur) = ACurName
                NumCur = NumCur + 1
            Next

            GetFolderList = 0

        Catch
            GetFolderList = -1
        End Try

    End Function

    ''' <summary>
    ''' Uses the same codes and 1-based List layout as GetFolderList, but lists only the files
    ''' directly in FolderName.
    ''' </summary>
    Function GetFileList(FolderName As String,
                         ByRef List() As String,
                         ByRef Count As Integer) As Integer
        Dim NumCur As Integer

        Count = 0

        If Not System.IO.Directory.Exists(FolderName) Then
            GetFileList = 1
            Exit Function
        End If

        Try
            Count = System.IO.Directory.GetFiles(FolderName).Length

            If Count < 1 Then
                GetFileList = 0
                Exit Function
            End If

            ReDim List(Count)
            NumCur = 1

            For Each ACurName As String In System.IO.Directory.GetFiles(FolderName)
                List(NumCur) = ACurName
                NumCur = NumCur + 1
            Next

            GetFileList = 0

        Catch
            GetFileList = -1
        End Try

    End Function

    ''' <summary>
    ''' Lists only the files that match the WildCard pattern, such as "*.txt"; a blank pattern
    ''' returns 2 before any listing.
    ''' </summary>
    Function GetFileListWC(FolderName As String,
                           WildCard As String,
                           ByRef List() As String,
                           ByRef Count As Integer) As Integer
        Dim NumCur As Integer

        Count = 0

        If Not System.IO.Directory.Exists(FolderName) Then
            GetFileListWC = 1
            Exit Function
        End If

        If WildCard.Trim() = "" Then
            GetFileListWC = 2
            Exit Function
        End If

        Try
            Count = System.IO.Directory.GetFiles(FolderName, WildCard).Length

            If Count < 1 Then
                GetFileListWC = 0
                Exit Function
            End If

            ReDim List(Count)
            NumCur = 1

            For Each ACurName As String In System.IO.Directory.GetFiles(FolderName, WildCard)
                List(NumCur) = ACurName
                NumCur = NumCur + 1
            Next

            GetFileListWC = 0

        Catch
            GetFileListWC = -1
        End Try

    End Function

    ''' <summary>
    ''' Ext holds extensions without dots, separated by "|": "txt|csv" searches "*.txt" and then
    ''' "*.csv", so the .txt matches come first in List. A blank Ext returns 2.
    ''' </summary>
    Function GetFileListExt(FolderName As String,
                            Ext As String,
                            ByRef List() As String,
                            ByRef Count As Integer) As Integer
        Dim NumAll As Integer

        Count = 0

        If Not System.IO.Directory.Exists(FolderName) Then
            GetFileListExt = 1
            Exit Function
        End If

        If Ext.Trim() = "" Then
            GetFileListExt = 2
            Exit Function
        End If

        Try
            Dim AllExt As String(): Dim LBd As Integer
            Dim UBd As Integer

            AllExt = Ext.Split(New Char() {"|"})
            LBd = AllExt.GetLowerBound(0)
            UBd = AllExt.GetUpperBound(0)

            NumAll = 0

            ' This first pass only sums the match counts so that List is sized once; a file that
            ' matches two patterns is counted and listed twice.
            For Idx = LBd To UBd
                NumAll = NumAll + System.IO.Directory.GetFiles(FolderName,
                                                               "*." + AllExt(Idx)).Length
            Next

            Count = NumAll

            If Count < 1 Then
                GetFileListExt = 0
                Exit Function
            End If

            ReDim List(NumAll)
            NumAll = 1

            For Idx = LBd To UBd
                For Each ACurName As String In System.IO.Directory.GetFiles(FolderName,
                                                                            "*." + AllExt(Idx))
                    List(NumAll) = ACurName
                    NumAll = NumAll + 1
                Next
            Next

            GetFileListExt = 0

        Catch
            GetFileListExt = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 for a blank name, 0 when the folder already exists or is created (CreateDirectory
    ''' also creates missing parents), and -1 on failure.
    ''' </summary>
    Public Function MakeFolder(FolderName As String) As Integer

        If FolderName.Trim() = "" Then
            MakeFolder = 1
            Exit Function
        End If

        If System.IO.Directory.Exists(FolderName) Then
            MakeFolder = 0
            Exit Function
        End If

        Try
            System.IO.Directory.CreateDirectory(FolderName)
            MakeFolder = 0

        Catch
            MakeFolder = -1
        End Try

    End Function

    ''' <summary>
    ''' A missing folder counts as done and returns 0; a blank name returns 1 and a failure returns
    ''' -1.
    ''' </summary>
    Public Function DeleteFolder(FolderName As String) As Integer

        If FolderName.Trim() = "" Then
            DeleteFolder = 1
            Exit Function
        End If

        If Not System.IO.Directory.Exists(FolderName) Then
            DeleteFolder = 0
            Exit Function
        End If

        Try
            ' Clears the folder's own attributes before the recursive delete of the folder and
            ' everything under it.
            System.IO.File.SetAttributes(FolderName,
                                         IO.FileAttributes.Normal)

            IO.Directory.Delete(FolderName, True)
            DeleteFolder = 0

        Catch
            DeleteFolder = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 for a blank name, 0 when the file is absent or has been deleted, and -1 on
    ''' failure; resetting the attributes first lets a read-only file be deleted.
    ''' </summary>
    Public Function DeleteFile(PathName As String) As Integer

        If PathName.Trim() = "" Then
            DeleteFile = 1
            Exit Function
        End If

        If Not System.IO.File.Exists(PathName) Then
            DeleteFile = 0
            Exit Function
        End If

        Try
            System.IO.File.SetAttributes(PathName,
                                         IO.FileAttributes.Normal)

            System.IO.File.Delete(PathName)
            DeleteFile = 0

        Catch
            DeleteFile = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 for a blank name, 2 when the trimmed names match as text, 3 for a missing source,
    ''' 4 for an existing destination, 0 after copying and -1 on failure. Two different spellings of
    ''' the same path pass the name test.
    ''' </summary>
    Public Function CopyFile(SourceName As String, DestName As String) As Integer

        If SourceName.Trim() = "" OrElse
           DestName.Trim() = "" Then
            CopyFile = 1
            Exit Function
        End If

        If SourceName.Trim() = DestName.Trim() Then
            CopyFile = 2
            Exit Function
        End If

        If Not System.IO.File.Exists(SourceName) Then
            CopyFile = 3
            Exit Function
        End If

        If System.IO.File.Exists(DestName) Then
            CopyFile = 4
            Exit Function
        End If

        Try
            Dim CurAttrib As IO.FileAttributes

            ' The source's attributes are saved, set to Normal for the copy, and restored in the
            ' Finally even if File.Copy throws. File.Copy is called without overwrite, so a
            ' destination that appears after the check also gives -1.
            CurAttrib = System.IO.File.GetAttributes(SourceName)

            System.IO.File.SetAttributes(SourceName,
                                         IO.FileAttributes.Normal)

            Try
                System.IO.File.Copy(SourceName, DestName)
            Finally
                System.IO.File.SetAttributes(SourceName, CurAttrib)
            End Try

            CopyFile = 0

        Catch
            CopyFile = -1
        End Try

    End Function

    ''' <summary>
    ''' Moves OldName to NewName and uses CopyFile's codes 1 to 4, 0 and -1.
    ''' </summary>
    Public Function RenameFile(OldName As String,
                               NewName As String) As Integer

        If OldName.Trim() = "" OrElse
           NewName.Trim() = "" Then

            RenameFile = 1
            Exit Function
        End If

        If OldName.Trim() = NewName.Trim() Then
            RenameFile = 2
            Exit Function
        End If

        If Not System.IO.File.Exists(OldName) Then
            RenameFile = 3
            Exit Function
        End If

        If System.IO.File.Exists(NewName) Then
            RenameFile = 4
            Exit Function
        End If

        Try
            System.IO.File.Move(OldName, NewName)
            RenameFile = 0

        Catch
            RenameFile = -1
        End Try

    End Function

    ''' <summary>
    ''' Swaps two files through a temporary name in NameA's folder. With x.dat and y.dat in folder
    ''' F, x.dat becomes F\_0000001.tmp when that name is free, y.dat becomes x.dat, and the
    ''' temporary file becomes y.dat.
    ''' </summary>
    Public Function SwapPathName(NameA As String, NameB As String) As Integer
        Try
            Dim FolderName As String: Dim TmpName As String
            Dim RetCode As Integer

            FolderName = System.IO.Path.GetDirectoryName(NameA)
            ' An empty TmpName, from a full or missing folder, makes the first RenameFile return
            ' 1.
            TmpName = GetTempFileName(FolderName)

            RetCode = RenameFile(NameA, TmpName)
            If RetCode <> 0 Then
                SwapPathName = RetCode
                Exit Function
            End If

            ' A failure after the first rename moves files back and then returns the failing
            ' RenameFile code; the results of the undo renames are not checked.
            RetCode = RenameFile(NameB, NameA)
            If RetCode <> 0 Then
                RenameFile(TmpName, NameA)
                SwapPathName = RetCode
                Exit Function
            End If

            RetCode = RenameFile(TmpName, NameB)

            If RetCode <> 0 Then
                RenameFile(NameA, NameB)
                RenameFile(TmpName, NameA)
            End If

            SwapPathName = RetCode

        Catch
            SwapPathName = -1
        End Try

    End Function

    Public Function MakePathName(FolderName As String, FileName As String) As String

        Try
            MakePathName = System.IO.Path.Combine(FolderName, FileName)
        Catch
            MakePathName = ""
        End Try

    End Function

    ''' <summary>
    ''' Joins the extension with exactly one dot: "txt" and ".txt" both turn "report" into
    ''' "report.txt", and a blank ExtName leaves the name as it is.
    ''' </summary>
    Public Function MakePathNameExt(FolderName As String, FileName As String,
                                    ExtName As String) As String

        Try
            Dim TmpName As String

            If ExtName.Trim() = "" Then
                TmpName = FileName
            ElseIf ExtName.StartsWith(".") Then
                TmpName = FileName & ExtName
            Else
                TmpName = FileName & "." & ExtName
            End If

            MakePathNameExt = System.IO.Path.Combine(FolderName, TmpName)

        Catch
            MakePathNameExt = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the root name of the first ready drive whose volume label equals DriveName, or "" if
    ''' none matches; IsReady is tested first with AndAlso because a drive that is not ready cannot
    ''' report its label.
    ''' </summary>
    Function GetDriveByName(DriveName As String) As String

        Try
            Dim AllDrives As System.IO.DriveInfo(): Dim Idx As Integer
            AllDrives = System.IO.DriveInfo.GetDrives()

            For Idx = 0 To AllDrives.Length - 1
                If AllDrives(Idx).IsReady AndAlso
                        AllDrives(Idx).VolumeLabel = DriveName Then

                    GetDriveByName = AllDrives(Idx).Name
                    Exit Function
                End If
            Next

            GetDriveByName = ""

        Catch
            GetDriveByName = ""
        End Try

    End Function

    ''' <summary>
    ''' Returns "" on an exception, but Nothing for a root path, because that is what
    ''' GetDirectoryName returns for it.
    ''' </summary>
    Public Function GetFolderName(PathName As String) As String

        Try
            GetFolderName = System.IO.Path.GetDirectoryName(PathName)
        Catch
            GetFolderName = ""
        End Try

    End Function

    Public Function GetFileName(PathName As String) As String

        Try
            GetFileName = System.IO.Path.GetFileName(PathName)
        Catch
            GetFileName = ""
        End Try

    End Function

    Public Function SepPathName(PathName As String,
                                ByRef FolderName As String,
                                ByRef FileName As String) As Integer

        Try
            FolderName = System.IO.Path.GetDirectoryName(PathName)
            FileName = System.IO.Path.GetFileName(PathName)
            SepPathName = 0

        Catch
            FolderName = ""
            FileName = ""
            SepPathName = -1
        End Try

    End Function

    ''' <summary>
    ''' Splits "C:\d\r.txt" into "C:\d", "r" and "txt", with Substring(1) dropping the dot. With no
    ''' extension, GetExtension returns "" and Substring(1) throws, so all three outputs become ""
    ''' and the result is -1.
    ''' </summary>
    Public Function SepPathNameExt(PathName As String,
                                   ByRef FolderName As String,
                                   ByRef FileName As String,
                                   ByRef ExtName As String) As Integer

        Try
            FolderName = System.IO.Path.GetDirectoryName(PathName)
            FileName = System.IO.Path.GetFileNameWithoutExtension(PathName)
            ExtName = System.IO.Path.GetExtension(PathName).Substring(1)

            SepPathNameExt = 0

        Catch
            FolderName = ""
            FileName = ""
            ExtName = ""
            SepPathNameExt = -1
        End Try

    End Function

    ''' <summary>
    ''' On failure, FilName keeps the whole input: "README" gives FilName "README", ExtName "" and
    ''' -1.
    ''' </summary>
    Public Function SepFileNameExt(FileName As String,
                                   ByRef FilName As String,
                                   ByRef ExtName As String) As Integer

        Try
            FilName = System.IO.Path.GetFileNameWithoutExtension(FileName)
            ExtName = System.IO.Path.GetExtension(FileName).Substring(1)
            SepFileNameExt = 0

        Catch
            FilName = FileName
            ExtName = ""
            SepFileNameExt = -1
        End Try

    End Function

    ''' <summary>
    ''' Returns the length in bytes, -1 when no file exists at the path, and -2 if reading it
    ''' throws.
    ''' </summary>
    Public Function GetFileSize(PathName As String) As Long

        Try

            If System.IO.File.Exists(PathName) Then
                Dim LenInfo As System.IO.FileInfo

                LenInfo = New System.IO.FileInfo(PathName)
                GetFileSize = LenInfo.Length
            Else
                GetFileSize = -1
            End If

        Catch
            GetFileSize = -2
        End Try

    End Function

    ''' <summary>
    ''' Returns the last write time in local time, or Nothing (the Date default, Date.MinValue) when
    ''' the file is missing or the call throws.
    ''' </summary>
    Public Function GetFileTime(PathName As String) As Date

        Try

            If System.IO.File.Exists(PathName) Then
                GetFileTime = System.IO.File.GetLastWriteTime(PathName)
            Else
                GetFileTime = Nothing
            End If

        Catch
            GetFileTime = Nothing
        End Try

    End Function

End Module
