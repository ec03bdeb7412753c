Imports System
Imports System.IO
Imports System.Threading
Imports System.Diagnostics
Imports System.ServiceProcess
Imports System.EventArgs

Public Class ECLogManager

#Region " Public Variables "


    ''' <summary>
    ''' Levels are ordered. addLog writes only when the current level is above LOG_NEVER and the
    ''' message level is at or below it. With LOG_TEST set, LOG_ERROR and LOG_TEST are written and
    ''' LOG_DEBUG is dropped.
    ''' </summary>
    Public Enum LOG_LEVEL_VALUES
        LOG_NEVER = 0
        LOG_ERROR = 1
        LOG_TEST = 3
        LOG_DEBUG = 5
    End Enum

    Public Shared Property logLevel() As LOG_LEVEL_VALUES
        Get
            Return logLevelLocal
        End Get
        Set(ByVal Value As LOG_LEVEL_VALUES)
            logLevelLocal = Value
        End Set
    End Property

    Public Shared Property fileName() As String
        Get
            Return fileNameLocal
        End Get
        Set(ByVal Value As String)
            ' A new name takes effect at the next openFile; an already open writer keeps writing
            ' to the old file.
            fileNameLocal = Value
        End Set
    End Property
#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Nothing is logged until logLevel is raised above LOG_NEVER.
    ''' </summary>
    Private Shared logLevelLocal As LOG_LEVEL_VALUES = LOG_LEVEL_VALUES.LOG_NEVER
    Private Shared fileNameLocal As String = ""
    ''' <summary>
    ''' While openFile has set this, addLog writes through it and leaves it open. While it is
    ''' Nothing, each addLog opens and closes the file itself.
    ''' </summary>
    Public Shared swFile As StreamWriter = Nothing

#End Region


#Region " Public Methods "
    ''' <summary>
    ''' Aggiunge un Log al file del LogManager
    ''' </summary>
    ''' <param name="strLog">Log da aggiunger al file</param>
    ''' <param name="logLevel">Livello di severità dell'errore</param>
    Public Shared Function addLog(ByVal strLog As String, _
        ByVal logLevel As LOG_LEVEL_VALUES) As Integer

        Dim retVal As Integer = 0
        Dim blnAutoOpen As Boolean = False

        ' make sure that we have some kind of log level set
        ' if the user didn't log this error because of the
        ' current log level

        If ((logLevelLocal > LOG_LEVEL_VALUES.LOG_NEVER) And (logLevel <= logLevelLocal)) Then
            SyncLock GetType(ECLogManager)
            Try
                ' if we didn't open the file, open it for this instance only
                If (swFile Is Nothing) Then
                    blnAutoOpen = True
                End If

                ' If opening fails, swFile stays Nothing, the write below throws, and the call
                ' returns -1.
                If (blnAutoOpen) Then
                    openFile()
                End If

                ' output to log file
                swFile.WriteLine(String.Format("{0} {1} <{2}.{3}> - {4}", Date.Now.ToShortDateString(), _
                    Date.Now.ToLongTimeString(), Process.GetCurrentProcess.Id.ToString, _
                    Thread.CurrentThread.GetHashCode.ToString(), strLog))

            Catch

                ' if it all fails, return an error
                retVal = -1

            Finally

                ' close output to log file automatically, also after a failed write
                If (blnAutoOpen) Then
                    closeFile()
                End If

            End Try
            End SyncLock
        End If

        ' assume everything is okay
        Return retVal

    End Function


    ''' <summary>
    ''' Apre il Log corrento del LogManager
    ''' </summary>
    Public Shared Function openFile() As Integer

        ' no errors
        Dim retVal As Integer = 0
        Dim newFileName As String

        ' can't open a file with a null name
        If (fileName.Length = 0) Then
            Return -1
        End If

        ' add a timestamp to the end of the log file, before the
        ' optional file name extension

        Dim dotIndex As Integer = fileName.LastIndexOf(".")
        ' The date is taken at open time, so app.log becomes app_yyyyMMdd.log. A writer kept open
        ' past midnight stays on the earlier file.
        If (dotIndex = -1) Then

            ' assume no extension
            newFileName = fileName & String.Format("_{0:yyyy}{1:MM}{2:dd}", Date.Now, Date.Now, Date.Now)

        Else

            ' place timestamp before the extension
            newFileName = fileName.Substring(0, dotIndex) & _
               String.Format("_{0:yyyy}{1:MM}{2:dd}", Date.Now, Date.Now, Date.Now) & _
               fileName.Substring(dotIndex)

        End If

        ' try to open the file
        Try

            ' close it if it's already open
            If (Not (swFile Is Nothing)) Then
                ' Only one writer is kept. AppendText creates the file if it is missing.
                closeFile()
            End If

            ' open the log file for appending
            swFile = File.AppendText(newFileName)

        Catch

            ' if this fails, return an error
            retVal = -1

        End Try

        Return retVal

    End Function


    ''' <summary>
    ''' Chiude il Log corrente del LogManager
    ''' </summary>
    Public Shared Function closeFile() As Integer

        ' no errors
        Dim retVal As Integer = 0

        Try

            ' commit any remaining stuff to disk 
            If (Not (swFile Is Nothing)) Then
                swFile.Flush()
                swFile.Close()
                ' Clearing the field makes the next addLog open the file on its own.
                swFile = Nothing
            End If

        Catch

            ' if this fails, return an error
            retVal = -1

        End Try

        Return retVal

    End Function


    ''' <summary>
    ''' Cancella i file vecchi del LogManager
    ''' </summary>
    ''' <param name="maxAgeDays">Numero di giorni di ritenzione</param>
    Public Shared Function eraseOldLogFiles(ByVal maxAgeDays As Integer) As Integer

        ' make sure they aren't messing up the parameters
        If (maxAgeDays < 0) Then
            Return -1
        End If

        ' setup the search for all log files. Assume that the log file extension
        ' is: name_yyyymmdd.extension
        ' build a wildcard string for searching
        Dim logFilesDirectoryInfo As DirectoryInfo = _
            New DirectoryInfo(Path.GetDirectoryName(Path.GetFullPath(fileName)))

        ' construct the filename searching
        Dim searchString As String = Path.GetFileNameWithoutExtension(fileName) & _
            "*" & Path.GetExtension(fileName)

        ' grab an array of FileInfo objects
        Dim logFiles As FileInfo() = logFilesDirectoryInfo.GetFiles(searchString)

        Dim currentDateTime As DateTime = DateTime.Now
        ' Age is judged by CreationTime, not by the date in the name. The name*ext pattern matches
        ' any file starting with the base name.
        Dim maxAgeTimeSpan As TimeSpan = New TimeSpan(maxAgeDays, 0, 0, 0)

        'step through all of the files that I found in the log 
        'directory.
        ' iterate backwards since we might be deleting files
        Dim i As Integer
        For i = logFiles.GetUpperBound(0) To logFiles.GetLowerBound(0) Step -1

            ' if the file is too old, it gets deleted
            If ((currentDateTime - logFiles(i).CreationTime) > maxAgeTimeSpan) Then
                ' Delete errors are not caught and reach the caller.
                logFiles(i).Delete()
            End If

        Next i

        ' removed 'em all!
        Return 0

    End Function
#End Region
End Class
