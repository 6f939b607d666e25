' Plays one of three Windows system sounds for each feedback event, and does nothing when sound
' feedback is turned off in the configuration.
Imports System.Media

''' <summary>The sounds that give feedback, when the option IsProvideFeedbackWithSound is on.</summary>
Public NotInheritable Class CYVETOSound

    Public Shared Sub playSound(ByVal sound As SoundType)
        If Not Common.Configuration.IsProvideFeedbackWithSound Then Return
        ' Any event not listed in the cases below falls through to the default beep.
        Select Case sound
            Case SoundType.ApplicationClose, SoundType.LongProcessFinished
                SystemSounds.Asterisk.Play()
            Case SoundType.CancelButtonClicked, SoundType.MessageBox
                SystemSounds.Exclamation.Play()
            Case Else
                SystemSounds.Beep.Play()
        End Select
    End Sub

End Class
