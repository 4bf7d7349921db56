' Stand-in for the members of the VB6 compatibility library (Microsoft.VisualBasic.Compatibility)
' that MsgQ calls: FixedLengthString, the twip and pixel conversions, and GetEXEName.

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' A string of a fixed number of characters: a value set is padded with spaces or cut to fit.
    ''' </summary>
    Public Class FixedLengthString
        Private ReadOnly m_iLength As Integer
        Private m_sValue As String

        Public Sub New(ByVal MaxChars As Integer)
            m_iLength = MaxChars
            Value = ""
        End Sub

        Public Property Value() As String
            Get
                Value = m_sValue
            End Get
            Set(ByVal NewValue As String)
                m_sValue = Left(NewValue & Space(m_iLength), m_iLength)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Conversions at the screen's resolution, 1440 twips an inch.
    ''' </summary>
    Public Module Support
        Private Const TWIPS_PER_INCH As Double = 1440

        Private Function ScreenDpi(ByVal bHorizontal As Boolean) As Double
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                If bHorizontal Then Return g.DpiX
                Return g.DpiY
            End Using
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X * ScreenDpi(True) / TWIPS_PER_INCH
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y * ScreenDpi(False) / TWIPS_PER_INCH
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TWIPS_PER_INCH / ScreenDpi(True)
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TWIPS_PER_INCH / ScreenDpi(False)
        End Function

        ''' <summary>
        ''' The running program's file name without its extension.
        ''' </summary>
        Public Function GetEXEName() As String
            Return System.IO.Path.GetFileNameWithoutExtension(Environment.GetCommandLineArgs()(0))
        End Function
    End Module

End Namespace
