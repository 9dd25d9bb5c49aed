' Stand-in for NETLock.Master, the licence class of a third-party licensing library that can't be
' had. It holds no licence and has no way to take one: the status it reports is never "Registered".
Public Class Master
    Public SoftwareName As String
    Public SoftwareVersion As String
    Public SoftwareCode As String
    Public strRegStatus As String

    Public Sub GetRegistrationStatus()
        strRegStatus = "Unregistered: no licence for " & SoftwareName & " " & SoftwareVersion & " was found on this computer."
    End Sub
End Class
