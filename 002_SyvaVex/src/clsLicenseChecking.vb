''' <summary>
''' Has an empty constructor and one method that shows a fixed message.
''' </summary>
Public Class clsLicenseChecking

    Public Sub New()

    End Sub

    Public Sub TrySomeCodeHere()

        MsgBox("Inside code now")

    End Sub

End Class
