' STAND-IN for the CAD host's COM server (NALLCOMSERVERLib.AllplApplication). The host is not
' rebuilt here. This class answers with the project that the host's stand-in program
' (stubs/AllplanHost) has open: that program publishes it in the registry under PublishKey while
' it runs. With no such program running, New fails, as a failed COM activation does.
Public Class AllplApplication

    Public Const PublishKey As String = "Software\Nemetschek\Allplan\StandIn\ActiveProject"

    Private ReadOnly oProject As AllplProject

    Public Sub New()
        Dim oKey As RegistryKey = Registry.CurrentUser.OpenSubKey(PublishKey)
        If oKey Is Nothing Then Throw New COMException("Class not registered: no host is running")
        Using oKey
            Dim iPid As Integer = CInt(oKey.GetValue("Pid", 0))
            Try
                If Process.GetProcessById(iPid).HasExited Then Throw New ArgumentException()
            Catch ex As ArgumentException
                Throw New COMException("Server execution failed: the host has exited")
            End Try
            oProject = New AllplProject(CInt(oKey.GetValue("Number", -1)), CStr(oKey.GetValue("Name", "")), CStr(oKey.GetValue("Path", "")))
        End Using
    End Sub

    Public ReadOnly Property ActiveProject As AllplProject
        Get
            Return oProject
        End Get
    End Property

End Class

Public Class AllplProject

    Public Sub New(iNumber As Integer, sName As String, sPath As String)
        Number = iNumber
        Name = sName
        Path = sPath
    End Sub

    Public ReadOnly Property Number As Integer
    Public ReadOnly Property Name As String
    Public ReadOnly Property Path As String

End Class
