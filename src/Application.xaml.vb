Class Application

    ' My.Application.Info.DirectoryPath 등에서 사용하는 어셈블리 정보
    Public ReadOnly Property Info As New ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

End Class
