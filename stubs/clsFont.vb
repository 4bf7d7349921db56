' Stand-in for the maker's RPSFont DLL: clsFont.SetFont, the one member MsgQ calls.

Namespace Global.RPSFont

    Public Class clsFont
        ''' <summary>
        ''' Gives each control, and the controls inside it, the system's standard font.
        ''' </summary>
        Public Sub SetFont(ByVal Controls As Control.ControlCollection)
            For Each ctl As Control In Controls
                ctl.Font = SystemFonts.DefaultFont
                SetFont(ctl.Controls)
            Next
        End Sub
    End Class

End Namespace
