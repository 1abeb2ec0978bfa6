' Tests share Module1's account and tables, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points MyAccountID at an account subkey of the test's own and removes that subkey afterwards.
''' </summary>
Public Class TestAccount
    Implements IDisposable

    Public ReadOnly Id As String = Base64Encode("test" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _previous As String = MyAccountID

    Public Sub New()
        MyAccountID = Id
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        MyAccountID = _previous
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\ICanZoomit\" & Id, False)
    End Sub

    ''' <summary>
    ''' WPF objects need an STA thread; an exception or failed assertion is rethrown here.
    ''' </summary>
    Public Shared Sub RunSta(body As Action)
        Dim err As Exception = Nothing
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              body()
                                          Catch ex As Exception
                                              err = ex
                                          End Try
                                      End Sub)
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub
End Class
