' Stand-in for the maker's ErrorObject DLL: clsErrorObject, with the members MsgQ calls late-bound
' through gErrObj. Add keeps one error, LogError appends it to AppErrorFile as a line, Clear forgets it.
Namespace Global.ErrorObject

    Public Class clsErrorObject
        Public AppName As String
        Public AppVersion As String
        Public WarningLevel As Short
        Public AppErrorFile As String
        Public FileSection As String
        Public AddlText As String

        Private m_bAdded As Boolean
        Private m_sNumber As String
        Private m_dDate As Date
        Private m_dTime As Date
        Private m_sModule As String
        Private m_sProcedure As String
        Private m_iLevel As Short

        ''' <summary>
        ''' The positions the callers leave empty are kept only so that the filled ones keep their
        ''' places: number 1st, date 5th, time 6th, module 8th, procedure 9th, level 14th.
        ''' </summary>
        Public Sub Add(ByVal Number As Object, Optional ByVal Unused2 As Object = Nothing,
                       Optional ByVal Unused3 As Object = Nothing, Optional ByVal Unused4 As Object = Nothing,
                       Optional ByVal ErrDate As Date = Nothing, Optional ByVal ErrTime As Date = Nothing,
                       Optional ByVal Unused7 As Object = Nothing, Optional ByVal ModuleName As String = "",
                       Optional ByVal ProcName As String = "", Optional ByVal Unused10 As Object = Nothing,
                       Optional ByVal Unused11 As Object = Nothing, Optional ByVal Unused12 As Object = Nothing,
                       Optional ByVal Unused13 As Object = Nothing, Optional ByVal Level As Short = 0)
            m_bAdded = True
            m_sNumber = CStr(Number)
            m_dDate = ErrDate
            m_dTime = ErrTime
            m_sModule = ModuleName
            m_sProcedure = ProcName
            m_iLevel = Level
        End Sub

        Public Sub LogError()
            If Not m_bAdded Or m_iLevel < WarningLevel Then Exit Sub
            System.IO.File.AppendAllText(AppErrorFile, String.Format("[{0}] {1:yyyy-MM-dd} {2:HH:mm:ss} {3} {4} {5} {6} error {7} level {8} {9}",
                FileSection, m_dDate, m_dTime, AppName, AppVersion, m_sModule, m_sProcedure, m_sNumber, m_iLevel, AddlText) & Environment.NewLine)
        End Sub

        Public Sub Clear()
            m_bAdded = False
        End Sub
    End Class

End Namespace
